' Produces the audit trail for one edit of a branch master record. The stored values come from the
' first row of rsMain, the edited values come from this object's own properties, and every
' difference becomes a call to bChangeHistory.AddChanges. Control runs in a fixed order inside one
' Try: look up the working date, take a correction batch ID into the iBatchID member, copy each
' stored column into a typed local, then compare field after field and add entries in that order.
' Besides rsMain, which must be loaded before the call, the routine shares iBatchID, bDataChanged,
' LastCorrectionOpr and CorrectedNode with the rest of the class. Option Explicit forces every
' local to be declared, and IIf's Object result is assigned straight into Long, Integer and String
' locals, which compiles only because Option Strict is not on for this code.
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Partial Public Class bBranchMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Compares the stored branch record in row 0 of rsMain with the current property values. Each
    ''' field that differs adds exactly one change-history entry, tagged with the correction batch,
    ''' the working date and the operator. bDataChanged is only ever set to True in this method and
    ''' is never cleared here, so it keeps whatever value it had on entry until a difference is
    ''' found.
    ''' </summary>
    Private Sub RecordChanges()
        ' Object so it can hold whatever FetchWorkingDate returns; it is passed unchanged to every
        ' entry as the working date.
        Dim tmpDate As Object
        ' New ClosingTime after normalisation; DateTime.MinValue stands for "no time" so that it
        ' can be compared with CDate.
        Dim objCheckDate As Object
        ' New ClassIIIExpDate after normalisation; DateTime.MinValue stands for "no date" in the
        ' comparison.
        Dim tmpClassIIIExpDate As Object

        ' The declared type of each local fixes the implicit conversion the stored value goes
        ' through. A stored value too large for that type raises OverflowException during the
        ' reads. Because all reads happen before the first comparison, such a failure leaves no
        ' entries and no flag change.
        Dim oldRsCode As Long
        Dim oldRsName As String
        Dim oldRsAddress1 As String
        Dim oldRsAddress2 As String
        Dim oldRsAddress3 As String
        Dim oldRsCity As String
        Dim oldRsStateCode As String
        Dim oldRsState As String
        Dim oldRsPin As String
        Dim oldRsPhone1 As String
        Dim oldRsPhone2 As String
        Dim oldRsFax As String
        Dim oldRsTelex As String
        Dim oldRsTelGraph As String
        Dim oldRsemail As String
        Dim oldRsIP As String
        Dim oldRsPort As String
        ' DDProtectionNo, MTProtection and TTProtection each land in a Long, so any whole number a
        ' 64-bit column can hold reads without overflow. A fractional stored value is rounded by
        ' the implicit conversion, and VB rounds exact halves to the even neighbour. So 2.5
        ' becomes 2 and 3.5 becomes 4 before any comparison takes place.
        Dim oldRsDDProtection As Long
        Dim oldRsMTProtection As Long
        Dim oldRsTTProtection As Long
        Dim oldRsAdviceNo As Long
        Dim oldRsCOTCredit As Long
        Dim oldRsCOTDebit As Long
        ' The Decimal locals hold stored amounts in base ten, so a stored 0.10 is kept as exactly
        ' one tenth rather than the nearest binary fraction. Equality against the new amount is
        ' then exact and is not disturbed by floating-point noise.
        Dim oldRsDDLimit As Decimal
        Dim oldRsAlphaCode As String
        ' RegionCode, CityCode and most flag and format columns are read into Integer locals, with
        ' null folded to 0. The history therefore cannot tell a branch whose region was never set
        ' from one whose region is explicitly 0. Either way, a new RegionCode of 14 logs an old
        ' value of 0.
        Dim oldRsRegionCode As Integer
        Dim oldRsCityCode As Integer
        Dim oldRsBrType As Integer
        Dim oldRsBranchGrade As String
        Dim oldRsRBIClearingCode As Long
        Dim oldRsMICRStatusCode As Long
        Dim oldRsHoliday As Integer
        Dim oldRsTimeSting As String
        Dim oldRsClearingZone As Long
        ' Object rather than Date so that a stored null can stay DBNull and be recognised by
        ' IsDateNull.
        Dim oldRsWorkingDate As Object
        Dim oldRsLastTrnDate As Object
        Dim oldRsSystemLock As Integer
        Dim oldRsTerminals As Integer
        Dim oldRsVoucherNumber As Long
        Dim oldRsMaxSlipWithdraw As Decimal
        Dim oldRsChequeBookStock As Integer
        Dim oldRsNomineeNo As Long
        Dim oldRsGLAcForHoFloppy As Integer
        Dim oldRsCodeForHoFloppy As String
        Dim oldRsCashierWindowOption As Integer
        Dim oldRsBalanceTransferHO As Integer
        Dim oldRsInd7IntPrintingFormat As Integer
        Dim oldRsPassBookPrintingFormat As Integer
        Dim oldRsMislaForFriday As Integer
        Dim oldRsTellerLimit As Decimal
        Dim oldRsMISBranchCode As String
        Dim oldRsMaintainanceMode As Integer
        Dim oldRsBrWiseClgApplicable As Integer
        Dim oldRsBankCodeDuringClg As Integer
        Dim oldRsSingleChqSlipTotalEntry As Integer
        Dim oldRsInwardClgWithChqNo As Integer
        Dim oldRsFloppyForOutwardClg As Integer
        Dim oldRsClgFloppyBrCode As Integer
        Dim oldRsHomeClgHODrSchdNo As Long
        Dim oldRsLocalClgSchFormat As Integer
        Dim oldRsHomeClgSchFormat As Integer
        ' Object because a null stored presentation date is kept as an empty string rather than a
        ' date.
        Dim tmpClgPresentationDt As Object
        Dim oldRsSameDayClgPosting As Integer
        Dim oldRsClgPosting As Integer
        Dim oldRsMICRFloppyBankCode As Integer
        Dim oldRsTransactionInLot As Integer
        Dim oldRsFloppyForInwardClg As Integer
        Dim oldRsOutWdHomeClgSubTrCode As String
        Dim oldRsOutWdHomeClgBrCode As String
        Dim oldRsClgApplNoForHVClg As Integer
        Dim oldRsHighValueClgAmount As Decimal
        Dim oldRsOutWdClgRecordAppend As Integer
        Dim oldRsNotAvailLocalClearing As Short
        Dim oldRsSelfBankClg As Integer
        Dim oldRsSelfBranchClg As Integer
        Dim oldRsMICR As Integer
        Dim oldRsCrClgChqRetPercentage As Decimal
        Dim oldRsCrClgChqRetMinAmt As Decimal
        Dim oldRsCrClgChqRetMaxAmt As Decimal
        Dim oldRsLastRemitTransNo As Double
        ' The three enum-typed locals take the stored number unchecked. Converting an integer to
        ' an enum does not verify that a member with that value exists, so a stored 7 stays 7 even
        ' when no member carries that value. The later comparisons work on that number instead of
        ' failing.
        Dim oldRsBrType1 As EnumClass.BranchTypeEnum
        Dim oldRsCoreBankingStatus As Integer
        Dim oldRsWANConnected As EnumClass.WanConnectionEnum
        Dim oldRsBrServerStatus As Integer
        Dim oldRsRouterIP As String
        Dim oldRsHODesignatedStatus As EnumClass.BranchStatusEnum
        Dim oldRsCanExecuteDayEnd As Integer
        Dim oldRsParentBranch As Long
        Dim oldRsCanIssueDD As Integer
        Dim oldRsDDCanBeIssueOn As Integer
        Dim oldRsHaveOnSiteATM As Integer
        Dim oldRsCanIssuePO As Integer
        Dim oldRsPOCanBeIssueOn As Integer
        Dim oldRsAllowDueDateChange As Byte
        Dim oldRsIsVATApplicable As Byte
        Dim oldRsAllowPostingAtHO As EnumClass.PostingStatusEnum
        Dim oldRsAllowPostingAtBranch As EnumClass.PostingStatusEnum
        Dim oldRsNumberofChqsInOnePage As Integer
        Dim oldRsDBBackupPath As String
        Dim oldRsCurrencyCode As String
        Dim oldRsTokenInputReqd As Integer
        Dim oldRsBaseCCyForOthCCy As String
        Dim oldRsBaseCCyGLAcnoForOthCCy As Double
        Dim oldRsBSRCode As String
        Dim oldRsFIUCode As String
        Dim oldRsUserDeptWiseAutho As Short
        Dim oldRsInstrDetEntByTeller As Short
        Dim oldRsLastDenoTallyDate As Date
        Dim oldRsLastChqNo As Integer
        Dim oldRsServiceBranchCode As Integer
        Dim oldRsMasCode As Integer
        Dim oldRsKeyNo As Integer
        Dim oldRsCurrencyWiseAutho As Short
        ' Object so that the raw column value, DBNull included, reaches the IsDate normalisation
        ' before the ClosingTime comparison.
        Dim oldRsClosingTime As Object
        Dim oldRsDualAuthoBrCode As Integer
        Dim oldRsSMSReqCodeList As String
        Dim oldRsSMSRespAddress As String
        Dim oldRsRTGSType As Integer
        ' Object for the same reason as ClosingTime: DBNull must survive until IsDate replaces it.
        Dim oldRsClassIIIExpDate As Object
        Dim oldRsBICCode As String
        Dim oldRsMICRForDisp As String

        ' The Try opens after the declarations, which cannot fail, and wraps the two lookups as
        ' well as the reads and comparisons. An exception from FetchWorkingDate or
        ' GetCorrectionBatchID is therefore wrapped and rethrown exactly like one from a column
        ' read or an AddChanges call.
        Try
            ' The same fixed branch code drives the working-date lookup and leads every entry. All
            ' entries therefore carry the same branch code and working date, whichever branch
            ' record is being edited.
            Dim FROMBRANCHCODE As Short = 9999

            '-- The function is used to recode the changes or to update
            tmpDate = FetchWorkingDate(FROMBRANCHCODE)
            ' One batch ID is taken per call, so every entry from a single edit shares one
            ' correction batch. It is fetched before any comparison, so every entry added below
            ' carries it.
            iBatchID = GetCorrectionBatchID()

            ' Row 0 of rsMain must hold the stored values for the branch being edited. If rsMain
            ' has no rows, Rows(0) throws; if a column name is missing, Item throws. Both failures
            ' surface through the Catch before any entry is added.
            With rsMain
                ' Every nullable column is folded to 0 or an empty string before comparison. A
                ' stored null and a new 0 or empty value therefore compare equal and write no
                ' entry. For example, a null Fax against a new "" logs nothing, while a new
                ' "12345" logs one entry whose old value is empty. VB also treats Nothing and ""
                ' as equal strings, so a property left as Nothing behaves like an empty one.
                oldRsCode = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                ' IIf is an ordinary function, not a short-circuit operator, so both value
                ' arguments are evaluated before it picks one. On every line like this the column
                ' is read once for IsDBNull and again for the value argument, null or not. The
                ' choice comes back as Object and is converted to the local's declared type only
                ' on assignment, which is where any cast or overflow error arises.
                oldRsName = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                ' Every read in this block goes through .Rows(0), so all stored values come from
                ' the same first row of rsMain. A stored value that is not text, such as a number,
                ' still reaches these String locals through the implicit conversion, so a stored
                ' 12 becomes "12" and is compared as that text.
                oldRsAddress1 = IIf(IsDBNull(.Rows(0).Item("Address1")), "", .Rows(0).Item("Address1"))
                oldRsAddress2 = IIf(IsDBNull(.Rows(0).Item("Address2")), "", .Rows(0).Item("Address2"))
                oldRsAddress3 = IIf(IsDBNull(.Rows(0).Item("Address3")), "", .Rows(0).Item("Address3"))
                oldRsCity = IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City"))
                oldRsStateCode = IIf(IsDBNull(.Rows(0).Item("StateCode")), "", .Rows(0).Item("StateCode"))
                oldRsState = IIf(IsDBNull(.Rows(0).Item("State")), "", .Rows(0).Item("State"))
                oldRsPin = IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin"))
                oldRsPhone1 = IIf(IsDBNull(.Rows(0).Item("Phone1")), "", .Rows(0).Item("Phone1"))
                oldRsPhone2 = IIf(IsDBNull(.Rows(0).Item("Phone2")), "", .Rows(0).Item("Phone2"))
                oldRsFax = IIf(IsDBNull(.Rows(0).Item("Fax")), "", .Rows(0).Item("Fax"))
                oldRsTelex = IIf(IsDBNull(.Rows(0).Item("Telex")), "", .Rows(0).Item("Telex"))
                oldRsTelGraph = IIf(IsDBNull(.Rows(0).Item("TelGraph")), "", .Rows(0).Item("TelGraph"))
                oldRsemail = IIf(IsDBNull(.Rows(0).Item("email")), "", .Rows(0).Item("email"))
                oldRsIP = IIf(IsDBNull(.Rows(0).Item("IP")), "", .Rows(0).Item("IP"))
                ' Port is held as text, so a numeric column value 8080 arrives as "8080". A new
                ' Port of "08080" differs from it and writes an entry even though both spell the
                ' same number, while a new "8080" writes nothing.
                oldRsPort = IIf(IsDBNull(.Rows(0).Item("Port")), "", .Rows(0).Item("Port"))
                ' The column DDProtectionNo feeds a local named oldRsDDProtection, but the history
                ' entry uses the column name DDProtectionNo.
                oldRsDDProtection = IIf(IsDBNull(.Rows(0).Item("DDProtectionNo")), 0, .Rows(0).Item("DDProtectionNo"))
                oldRsMTProtection = IIf(IsDBNull(.Rows(0).Item("MTProtection")), 0, .Rows(0).Item("MTProtection"))
                oldRsTTProtection = IIf(IsDBNull(.Rows(0).Item("TTProtection")), 0, .Rows(0).Item("TTProtection"))
                oldRsAdviceNo = IIf(IsDBNull(.Rows(0).Item("AdviceNo")), 0, .Rows(0).Item("AdviceNo"))
                oldRsCOTCredit = IIf(IsDBNull(.Rows(0).Item("COTCredit")), 0, .Rows(0).Item("COTCredit"))
                oldRsCOTDebit = IIf(IsDBNull(.Rows(0).Item("COTDebit")), 0, .Rows(0).Item("COTDebit"))
                oldRsDDLimit = IIf(IsDBNull(.Rows(0).Item("DDLimit")), 0, .Rows(0).Item("DDLimit"))
                oldRsAlphaCode = IIf(IsDBNull(.Rows(0).Item("AlphaCode")), "", .Rows(0).Item("AlphaCode"))
                ' Integer holds up to 2,147,483,647; a stored RegionCode beyond that throws here.
                ' The same applies to every Integer local below.
                oldRsRegionCode = IIf(IsDBNull(.Rows(0).Item("RegionCode")), 0, .Rows(0).Item("RegionCode"))
                oldRsCityCode = IIf(IsDBNull(.Rows(0).Item("CityCode")), 0, .Rows(0).Item("CityCode"))
                oldRsBrType = 0
                oldRsBranchGrade = IIf(IsDBNull(.Rows(0).Item("BranchGrade")), "", .Rows(0).Item("BranchGrade"))
                oldRsRBIClearingCode = IIf(IsDBNull(.Rows(0).Item("RBIClearingCode")), 0, .Rows(0).Item("RBIClearingCode"))
                oldRsMICRStatusCode = IIf(IsDBNull(.Rows(0).Item("MICRStatusCode")), 0, .Rows(0).Item("MICRStatusCode"))
                oldRsHoliday = IIf(IsDBNull(.Rows(0).Item("Holiday")), 0, .Rows(0).Item("Holiday"))
                oldRsTimeSting = IIf(IsDBNull(.Rows(0).Item("TimeSting")), "", .Rows(0).Item("TimeSting"))
                oldRsClearingZone = IIf(IsDBNull(.Rows(0).Item("ClearingZone")), 0, .Rows(0).Item("ClearingZone"))
                ' Kept as DBNull rather than folded to a default, so the null test before the
                ' WorkingDate comparison can recognise a missing stored date.
                oldRsWorkingDate = IIf(IsDBNull(.Rows(0).Item("WorkingDate")), DBNull.Value, .Rows(0).Item("WorkingDate"))
                ' Kept as DBNull for the same reason, so the LastTrnDate comparison is skipped
                ' when no stored date exists.
                oldRsLastTrnDate = IIf(IsDBNull(.Rows(0).Item("LastTrnDate")), DBNull.Value, .Rows(0).Item("LastTrnDate"))
                oldRsSystemLock = IIf(IsDBNull(.Rows(0).Item("SystemLock")), 0, .Rows(0).Item("SystemLock"))
                oldRsTerminals = IIf(IsDBNull(.Rows(0).Item("Terminals")), 0, .Rows(0).Item("Terminals"))
                ' Long holds up to 9,223,372,036,854,775,807, so voucher and similar counters read
                ' into Long cannot overflow on any value that fits a Long column.
                oldRsVoucherNumber = IIf(IsDBNull(.Rows(0).Item("VoucherNumber")), 0, .Rows(0).Item("VoucherNumber"))
                oldRsMaxSlipWithdraw = IIf(IsDBNull(.Rows(0).Item("MaxSlipWithdraw")), 0, .Rows(0).Item("MaxSlipWithdraw"))
                oldRsChequeBookStock = IIf(IsDBNull(.Rows(0).Item("ChequeBookStock")), 0, .Rows(0).Item("ChequeBookStock"))
                oldRsNomineeNo = IIf(IsDBNull(.Rows(0).Item("NomineeNo")), 0, .Rows(0).Item("NomineeNo"))
                oldRsGLAcForHoFloppy = IIf(IsDBNull(.Rows(0).Item("GLAcForHoFloppy")), 0, .Rows(0).Item("GLAcForHoFloppy"))
                oldRsCodeForHoFloppy = IIf(IsDBNull(.Rows(0).Item("CodeForHoFloppy")), "", .Rows(0).Item("CodeForHoFloppy"))
                oldRsCashierWindowOption = IIf(IsDBNull(.Rows(0).Item("CashierWindowOption")), 0, .Rows(0).Item("CashierWindowOption"))
                oldRsBalanceTransferHO = IIf(IsDBNull(.Rows(0).Item("BalanceTransferHO")), 0, .Rows(0).Item("BalanceTransferHO"))
                oldRsInd7IntPrintingFormat = IIf(IsDBNull(.Rows(0).Item("Ind7IntPrintingFormat")), 0, .Rows(0).Item("Ind7IntPrintingFormat"))
                oldRsPassBookPrintingFormat = IIf(IsDBNull(.Rows(0).Item("PassBookPrintingFormat")), 0, .Rows(0).Item("PassBookPrintingFormat"))
                oldRsMislaForFriday = IIf(IsDBNull(.Rows(0).Item("MislaForFriday")), 0, .Rows(0).Item("MislaForFriday"))
                oldRsTellerLimit = IIf(IsDBNull(.Rows(0).Item("TellerLimit")), 0, .Rows(0).Item("TellerLimit"))
                oldRsMISBranchCode = IIf(IsDBNull(.Rows(0).Item("MISBranchCode")), "", .Rows(0).Item("MISBranchCode"))
                oldRsMaintainanceMode = IIf(IsDBNull(.Rows(0).Item("MaintainanceMode")), 0, .Rows(0).Item("MaintainanceMode"))
                oldRsBrWiseClgApplicable = IIf(IsDBNull(.Rows(0).Item("BrWiseClgApplicable")), 0, .Rows(0).Item("BrWiseClgApplicable"))
                oldRsBankCodeDuringClg = IIf(IsDBNull(.Rows(0).Item("BankCodeDuringClg")), 0, .Rows(0).Item("BankCodeDuringClg"))
                oldRsSingleChqSlipTotalEntry = IIf(IsDBNull(.Rows(0).Item("SingleChqSlipTotalEntry")), 0, .Rows(0).Item("SingleChqSlipTotalEntry"))
                oldRsInwardClgWithChqNo = IIf(IsDBNull(.Rows(0).Item("InwardClgWithChqNo")), 0, .Rows(0).Item("InwardClgWithChqNo"))
                oldRsFloppyForOutwardClg = IIf(IsDBNull(.Rows(0).Item("FloppyForOutwardClg")), 0, .Rows(0).Item("FloppyForOutwardClg"))
                oldRsClgFloppyBrCode = IIf(IsDBNull(.Rows(0).Item("ClgFloppyBrCode")), 0, .Rows(0).Item("ClgFloppyBrCode"))
                oldRsHomeClgHODrSchdNo = IIf(IsDBNull(.Rows(0).Item("HomeClgHODrSchdNo")), 0, .Rows(0).Item("HomeClgHODrSchdNo"))
                oldRsLocalClgSchFormat = IIf(IsDBNull(.Rows(0).Item("LocalClgSchFormat")), 0, .Rows(0).Item("LocalClgSchFormat"))
                oldRsHomeClgSchFormat = IIf(IsDBNull(.Rows(0).Item("HomeClgSchFormat")), 0, .Rows(0).Item("HomeClgSchFormat"))
                ' A null presentation date is held as an empty string, not DBNull. So it is not
                ' screened by IsDateNull like the other dates and goes straight into the
                ' late-bound comparison.
                tmpClgPresentationDt = IIf(IsDBNull(.Rows(0).Item("ClgPresentationDate")), "", .Rows(0).Item("ClgPresentationDate"))
                oldRsSameDayClgPosting = IIf(IsDBNull(.Rows(0).Item("SameDayClgPosting")), 0, .Rows(0).Item("SameDayClgPosting"))
                oldRsClgPosting = IIf(IsDBNull(.Rows(0).Item("ClgPosting")), 0, .Rows(0).Item("ClgPosting"))
                oldRsMICRFloppyBankCode = IIf(IsDBNull(.Rows(0).Item("MICRFloppyBankCode")), 0, .Rows(0).Item("MICRFloppyBankCode"))
                ' The column name here, TrnInLot, differs from the property and history name
                ' TransactionInLot.
                oldRsTransactionInLot = IIf(IsDBNull(.Rows(0).Item("TrnInLot")), 0, .Rows(0).Item("TrnInLot"))
                oldRsFloppyForInwardClg = IIf(IsDBNull(.Rows(0).Item("FloppyForInwardClg")), 0, .Rows(0).Item("FloppyForInwardClg"))
                oldRsOutWdHomeClgSubTrCode = IIf(IsDBNull(.Rows(0).Item("OutWdHomeClgSubTrCode")), "", .Rows(0).Item("OutWdHomeClgSubTrCode"))
                oldRsOutWdHomeClgBrCode = IIf(IsDBNull(.Rows(0).Item("OutWdHomeClgBrCode")), "", .Rows(0).Item("OutWdHomeClgBrCode"))
                oldRsClgApplNoForHVClg = IIf(IsDBNull(.Rows(0).Item("ClgApplNoForHVClg")), 0, .Rows(0).Item("ClgApplNoForHVClg"))
                oldRsHighValueClgAmount = IIf(IsDBNull(.Rows(0).Item("HighValueClgAmount")), 0, .Rows(0).Item("HighValueClgAmount"))
                oldRsOutWdClgRecordAppend = IIf(IsDBNull(.Rows(0).Item("OutWdClgRecordAppend")), 0, .Rows(0).Item("OutWdClgRecordAppend"))
                ' Short holds -32768 to 32767, so a stored value outside that range throws here
                ' and fails the whole method.
                oldRsNotAvailLocalClearing = IIf(IsDBNull(.Rows(0).Item("NotAvailLocalClearing")), 0, .Rows(0).Item("NotAvailLocalClearing"))
                oldRsSelfBankClg = IIf(IsDBNull(.Rows(0).Item("SelfBankClg")), 0, .Rows(0).Item("SelfBankClg"))
                oldRsSelfBranchClg = IIf(IsDBNull(.Rows(0).Item("SelfBranchClg")), 0, .Rows(0).Item("SelfBranchClg"))
                oldRsMICR = IIf(IsDBNull(.Rows(0).Item("MICR")), 0, .Rows(0).Item("MICR"))
                ' The column name here, CrClgChqRetPerc, is shorter than the property and history
                ' name.
                oldRsCrClgChqRetPercentage = IIf(IsDBNull(.Rows(0).Item("CrClgChqRetPerc")), 0, .Rows(0).Item("CrClgChqRetPerc"))
                oldRsCrClgChqRetMinAmt = IIf(IsDBNull(.Rows(0).Item("CrClgChqRetMinAmt")), 0, .Rows(0).Item("CrClgChqRetMinAmt"))
                oldRsCrClgChqRetMaxAmt = IIf(IsDBNull(.Rows(0).Item("CrClgChqRetMaxAmt")), 0, .Rows(0).Item("CrClgChqRetMaxAmt"))
                oldRsLastRemitTransNo = IIf(IsDBNull(.Rows(0).Item("LastRemitTransNo")), 0, .Rows(0).Item("LastRemitTransNo"))
                ' A null BrType becomes the underlying value 0 of BranchTypeEnum, whether or not 0
                ' is a named member. The comparison further down is on that underlying value.
                oldRsBrType1 = IIf(IsDBNull(.Rows(0).Item("BrType")), 0, .Rows(0).Item("BrType"))
                oldRsCoreBankingStatus = IIf(IsDBNull(.Rows(0).Item("CoreBankingStatus")), 0, .Rows(0).Item("CoreBankingStatus"))
                ' A null WANConnected becomes the underlying value 0 of WanConnectionEnum.
                oldRsWANConnected = IIf(IsDBNull(.Rows(0).Item("WANConnected")), 0, .Rows(0).Item("WANConnected"))
                oldRsBrServerStatus = IIf(IsDBNull(.Rows(0).Item("BrServerStatus")), 0, .Rows(0).Item("BrServerStatus"))
                oldRsRouterIP = IIf(IsDBNull(.Rows(0).Item("RouterIP")), "", .Rows(0).Item("RouterIP"))
                ' A null HODesignatedStatus becomes the underlying value 0 of BranchStatusEnum.
                oldRsHODesignatedStatus = IIf(IsDBNull(.Rows(0).Item("HODesignatedStatus")), 0, .Rows(0).Item("HODesignatedStatus"))
                oldRsCanExecuteDayEnd = IIf(IsDBNull(.Rows(0).Item("CanExecuteDayEnd")), 0, .Rows(0).Item("CanExecuteDayEnd"))
                oldRsParentBranch = IIf(IsDBNull(.Rows(0).Item("ParentBranch")), 0, .Rows(0).Item("ParentBranch"))
                oldRsCanIssueDD = IIf(IsDBNull(.Rows(0).Item("CanIssueDD")), 0, .Rows(0).Item("CanIssueDD"))
                oldRsDDCanBeIssueOn = IIf(IsDBNull(.Rows(0).Item("DDCanBeIssueOn")), 0, .Rows(0).Item("DDCanBeIssueOn"))
                oldRsHaveOnSiteATM = IIf(IsDBNull(.Rows(0).Item("HaveOnSiteATM")), 0, .Rows(0).Item("HaveOnSiteATM"))
                oldRsCanIssuePO = IIf(IsDBNull(.Rows(0).Item("CanIssuePO")), 0, .Rows(0).Item("CanIssuePO"))
                oldRsPOCanBeIssueOn = IIf(IsDBNull(.Rows(0).Item("POCanBeIssueOn")), 0, .Rows(0).Item("POCanBeIssueOn"))
                ' Byte holds 0 to 255, so a stored value of 256 or a negative one throws here.
                oldRsAllowDueDateChange = IIf(IsDBNull(.Rows(0).Item("AllowDueDateChange")), 0, .Rows(0).Item("AllowDueDateChange"))
                ' Same Byte range applies: only 0 to 255 can be read without an OverflowException.
                oldRsIsVATApplicable = IIf(IsDBNull(.Rows(0).Item("IsVATApplicable")), 0, .Rows(0).Item("IsVATApplicable"))
                ' DataRow lookup by column name falls back to a case-insensitive match, so the
                ' lower-case names here still find their columns.
                oldRsAllowPostingAtHO = IIf(IsDBNull(.Rows(0).Item("allowpostingatho")), 0, .Rows(0).Item("allowpostingatho"))
                oldRsAllowPostingAtBranch = IIf(IsDBNull(.Rows(0).Item("allowpostingatbranch")), 0, .Rows(0).Item("allowpostingatbranch"))
                oldRsNumberofChqsInOnePage = IIf(IsDBNull(.Rows(0).Item("NumberofChqsInOnePage")), 0, .Rows(0).Item("NumberofChqsInOnePage"))
                oldRsDBBackupPath = IIf(IsDBNull(.Rows(0).Item("DBBackupPath")), "", .Rows(0).Item("DBBackupPath"))
                oldRsCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                oldRsTokenInputReqd = IIf(IsDBNull(.Rows(0).Item("TokenInputReqd")), 0, .Rows(0).Item("TokenInputReqd"))
                oldRsBaseCCyForOthCCy = IIf(IsDBNull(.Rows(0).Item("BaseCCyForOthCCy")), "", .Rows(0).Item("BaseCCyForOthCCy"))
                oldRsBaseCCyGLAcnoForOthCCy = IIf(IsDBNull(.Rows(0).Item("BaseCCyGLAcnoForOthCCy")), 0, .Rows(0).Item("BaseCCyGLAcnoForOthCCy"))
                oldRsBSRCode = IIf(IsDBNull(.Rows(0).Item("BSRCode")), "", .Rows(0).Item("BSRCode"))
                oldRsFIUCode = IIf(IsDBNull(.Rows(0).Item("FIUCode")), "", .Rows(0).Item("FIUCode"))
                ' Short range -32768 to 32767 applies to this read and the next.
                oldRsUserDeptWiseAutho = IIf(IsDBNull(.Rows(0).Item("UserDeptWiseAutho")), 0, .Rows(0).Item("UserDeptWiseAutho"))
                oldRsInstrDetEntByTeller = IIf(IsDBNull(.Rows(0).Item("InstrDetEntByTeller")), 0, .Rows(0).Item("InstrDetEntByTeller"))
                ' Held in a Date variable, so the null test before the LastDenoTallyDate
                ' comparison sees whatever GetDateFromDB returns for a null column.
                oldRsLastDenoTallyDate = GetDateFromDB(.Rows(0).Item("LastDenoTallyDate"))
                oldRsLastChqNo = IIf(IsDBNull(.Rows(0).Item("LastChqNo")), 0, .Rows(0).Item("LastChqNo"))
                oldRsKeyNo = IIf(IsDBNull(.Rows(0).Item("KeyNo")), 0, .Rows(0).Item("KeyNo"))
                oldRsServiceBranchCode = IIf(IsDBNull(.Rows(0).Item("ServiceBranchCode")), 0, .Rows(0).Item("ServiceBranchCode"))
                oldRsMasCode = IIf(IsDBNull(.Rows(0).Item("MasCode")), 0, .Rows(0).Item("MasCode"))
                ' Short range -32768 to 32767 applies here as well.
                oldRsCurrencyWiseAutho = IIf(IsDBNull(.Rows(0).Item("CurrencyWiseAutho")), 0, .Rows(0).Item("CurrencyWiseAutho"))
                ' Read raw, without folding null to a default, because the ClosingTime
                ' normalisation treats DBNull and any other non-date value alike.
                oldRsClosingTime = .Rows(0).Item("ClosingTime")
                oldRsDualAuthoBrCode = IIf(IsDBNull(.Rows(0).Item("DualAuthoBrCode")), 0, .Rows(0).Item("DualAuthoBrCode"))
                oldRsSMSReqCodeList = IIf(IsDBNull(.Rows(0).Item("SMSReqCodeList")), "", .Rows(0).Item("SMSReqCodeList"))
                oldRsSMSRespAddress = IIf(IsDBNull(.Rows(0).Item("SMSRespAddress")), "", .Rows(0).Item("SMSRespAddress"))
                oldRsRTGSType = IIf(IsDBNull(.Rows(0).Item("RTGSType")), 0, .Rows(0).Item("RTGSType"))
                ' Read raw for the same reason as ClosingTime; the later IsDate check turns DBNull
                ' into DateTime.MinValue.
                oldRsClassIIIExpDate = .Rows(0).Item("ClassIIIExpDate")
                oldRsBICCode = IIf(IsDBNull(.Rows(0).Item("BICCode")), "", .Rows(0).Item("BICCode"))
                oldRsMICRForDisp = IIf(IsDBNull(.Rows(0).Item("MICRForDisp")), "", .Rows(0).Item("MICRForDisp"))

                ' One history object gathers every entry of this call. Each differing field adds
                ' exactly one entry, and unchanged fields add none.
                Dim objChangeHistory As New bChangeHistory

                ' Code is both a compared field and the record key passed to every entry. When
                ' Code changes, this entry and every later one are filed under the new Code. The
                ' old code survives only as this entry's old value.
                If oldRsCode <> Code Then
                    ' Raised for each changed field. Since nothing here resets it, it stays True
                    ' once any field has differed.
                    bDataChanged = True
                    ' CShort(CorrectedNode) raises OverflowException when CorrectedNode lies
                    ' outside -32768 to 32767. Every entry converts it the same way, so the first
                    ' changed field would end the whole call with that error.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Code", oldRsCode, "Old Code: " & oldRsCode, Code, "New Code: " & Code, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsName <> Name Then
                    ' In this block and in most that follow, bDataChanged is raised before
                    ' AddChanges runs. AddChanges may throw, or the CShort conversion evaluated
                    ' for its argument list may overflow. In either case the flag is already True
                    ' even though no entry for this field was added, and the Catch then rethrows.
                    bDataChanged = True
                    ' Every AddChanges call in this method passes the same arguments apart from
                    ' the field name, the two values and the two readable texts. The shared ones
                    ' are the fixed branch code, the batch ID, the table name "BranchMaster", Code
                    ' in two places, tmpDate, LastCorrectionOpr twice, CShort(CorrectedNode),
                    ' DBNull.Value and the same numeric constants. Adding a compared field means
                    ' reading its stored column above, copying one block and changing only those
                    ' five arguments.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Name", oldRsName, "Old Name : " & oldRsName, Name, "New Name: " & Name, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                ' The three address lines are compared separately. Moving text from Address1 to
                ' Address2 in one edit therefore writes two entries: one showing Address1 losing
                ' the text and one showing Address2 gaining it.
                If oldRsAddress1 <> Address1 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Address1", oldRsAddress1, "Old Address1 : " & oldRsAddress1, Address1, "New Address1: " & Address1, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsAddress2 <> Address2 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Address2", oldRsAddress2, "Old Address2 : " & oldRsAddress2, Address2, "New Address2: " & Address2, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsAddress3 <> Address3 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Address3", oldRsAddress3, "Old Address3 : " & oldRsAddress3, Address3, "New Address3: " & Address3, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' City is compared as free text and independently of CityCode further down.
                ' Changing the city name without its code, or the code without the name, writes
                ' exactly one entry.
                If oldRsCity <> City Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "City", oldRsCity, "Old City : " & oldRsCity, City, "New City: " & City, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' State is checked before StateCode, so the entries come out in that order even
                ' though StateCode is read first.
                If oldRsState <> State Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "State", oldRsState, "Old State : " & oldRsState, State, "New State: " & State, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsStateCode <> StateCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "StateCode", oldRsStateCode, "Old StateCode : " & oldRsStateCode, StateCode, "New StateCode: " & StateCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Pin is compared as text, so leading zeros count. A stored "012345" against a new
                ' "12345" writes an entry, although both hold the same digits after the zero.
                If oldRsPin <> Pin Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Pin", oldRsPin, "Old Pin : " & oldRsPin, Pin, "New Pin: " & Pin, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Phone numbers are compared character by character, not as numbers. The same
                ' number written with a space or dash, such as "12 345" against "12345", counts as
                ' a change and is logged.
                If oldRsPhone1 <> Phone1 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Phone1", oldRsPhone1, "Old Phone1 : " & oldRsPhone1, Phone1, "New Phone1: " & Phone1, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsPhone2 <> Phone2 Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Phone2", oldRsPhone2, "Old Phone2 : " & oldRsPhone2, Phone2, "New Phone2: " & Phone2, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsFax <> Fax Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Fax", oldRsFax, "Old Fax : " & oldRsFax, Fax, "New Fax : " & Fax, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsTelex <> Telex Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Telex", oldRsTelex, "Old Telex : " & oldRsTelex, Telex, "New Telex : " & Telex, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsTelGraph <> TelGraph Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "TelGraph", oldRsTelGraph, "Old TelGraph : " & oldRsTelGraph, TelGraph, "New TelGraph : " & TelGraph, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' With VB's default Binary Option Compare, the <> on these strings is ordinal and
                ' case-sensitive. Changing only the capitalisation of the email value therefore
                ' writes an entry. The same holds for every other String comparison in this
                ' method.
                If oldRsemail <> email Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "email", oldRsemail, "Old email : " & oldRsemail, email, "New email : " & email, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If oldRsIP <> IP Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "IP", oldRsIP, "Old IP : " & oldRsIP, IP, "New IP : " & IP, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsPort <> Port Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Port", oldRsPort, "Old Port : " & oldRsPort, Port, "New Port : " & Port, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' The stored side is a Long. Whatever numeric type the DDProtectionNo property
                ' has, VB widens both operands to a common numeric type before comparing. A stored
                ' 5 and a new 5 therefore compare equal regardless of their declared widths.
                If oldRsDDProtection <> DDProtectionNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "DDProtectionNo", oldRsDDProtection, "Old DDProtectionNo : " & oldRsDDProtection, DDProtectionNo, "New DDProtectionNo : " & DDProtectionNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMTProtection <> MTProtection Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MTProtection", oldRsMTProtection, "Old MTProtection : " & oldRsMTProtection, MTProtection, "New MTProtection : " & MTProtection, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsTTProtection <> TTProtection Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "TTProtection", oldRsTTProtection, "Old TTProtection : " & oldRsTTProtection, TTProtection, "New TTProtection : " & TTProtection, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsAdviceNo <> AdviceNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "AdviceNo", oldRsAdviceNo, "Old AdviceNo : " & oldRsAdviceNo, AdviceNo, "New AdviceNo : " & AdviceNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' COTCredit and COTDebit are compared one after the other and logged separately.
                ' Swapping the two values writes two entries, COTCredit first. For example, stored
                ' credit 10 and debit 20 becoming credit 20 and debit 10 logs both fields.
                If oldRsCOTCredit <> COTCredit Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "COTCredit", oldRsCOTCredit, "Old COTCredit : " & oldRsCOTCredit, COTCredit, "New COTCredit : " & COTCredit, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCOTDebit <> COTDebit Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "COTDebit", oldRsCOTDebit, "Old COTDebit : " & oldRsCOTDebit, COTDebit, "New COTDebit : " & COTDebit, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Decimal comparison ignores trailing zeros. A stored 5000.00 against a new 5000
                ' writes no entry, while 5000.50 against 5000 writes one.
                If oldRsDDLimit <> DDLimit Then
                    bDataChanged = True
                    ' Decimal-to-text conversion in the description follows the current culture,
                    ' so the decimal separator in the readable text may vary by machine.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "DDLimit", oldRsDDLimit, "Old DDLimit : " & oldRsDDLimit, DDLimit, "New DDLimit : " & DDLimit, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsAlphaCode <> AlphaCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "AlphaCode", oldRsAlphaCode, "Old AlphaCode : " & oldRsAlphaCode, AlphaCode, "New AlphaCode : " & AlphaCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsRegionCode <> RegionCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "RegionCode", oldRsRegionCode, "Old RegionCode : " & oldRsRegionCode, RegionCode, "New RegionCode : " & RegionCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCityCode <> CityCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CityCode", oldRsCityCode, "Old CityCode : " & oldRsCityCode, CityCode, "New CityCode : " & CityCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBrType <> BranchType Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BranchType", oldRsBrType, "Old BranchType : " & oldRsBrType, BranchType, "New BranchType : " & BranchType, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBranchGrade <> BranchGrade Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BranchGrade", oldRsBranchGrade, "Old BranchGrade : " & oldRsBranchGrade, BranchGrade, "New BranchGrade : " & BranchGrade, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' On the old side the clearing code is a Long, so the readable text is built from
                ' its plain digits. A stored 44 appears as "Old RBIClearingCode : 44", with no
                ' padding or group separators.
                If oldRsRBIClearingCode <> RBIClearingCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "RBIClearingCode", oldRsRBIClearingCode, "Old RBIClearingCode : " & oldRsRBIClearingCode, RBIClearingCode, "New RBIClearingCode : " & RBIClearingCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMICRStatusCode <> MICRStatusCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MICRStatusCode", oldRsMICRStatusCode, "Old MICRStatusCode : " & oldRsMICRStatusCode, MICRStatusCode, "New MICRStatusCode : " & MICRStatusCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsHoliday <> Holiday Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Holiday", oldRsHoliday, "Old Holiday : " & oldRsHoliday, Holiday, "New Holiday : " & Holiday, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' TimeSting is compared as plain text, not as a time. "9:00" and "09:00" are
                ' therefore different values here, and the pair writes an entry.
                If oldRsTimeSting <> TimeSting Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "TimeSting", oldRsTimeSting, "Old TimeSting : " & oldRsTimeSting, TimeSting, "New TimeSting : " & TimeSting, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsClearingZone <> ClearingZone Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClearingZone", oldRsClearingZone, "Old ClearingZone : " & oldRsClearingZone, ClearingZone, "New ClearingZone : " & ClearingZone, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Working dates are compared only when both the stored and the new value are real
                ' dates. A change from null to a date, or from a date to null, writes no entry and
                ' does not set bDataChanged.
                If IsDateNull(oldRsWorkingDate) = False AndAlso IsDateNull(WorkingDate) = False Then
                    ' oldRsWorkingDate is an Object, so this <> is resolved at run time from the
                    ' actual types of the two values. With two Date values, the full date and time
                    ' of day are compared. The same calendar day at a different time, such as
                    ' midnight against ten in the morning, counts as a change.
                    If oldRsWorkingDate <> WorkingDate Then
                        bDataChanged = True
                        ' Concatenating a date into the description text uses the current
                        ' culture's date format, so the readable text depends on the settings of
                        ' the machine running this code.
                        objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "WorkingDate", oldRsWorkingDate, "Old WorkingDate : " & oldRsWorkingDate, WorkingDate, "New WorkingDate : " & WorkingDate, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                End If
                ' Same rule as WorkingDate: a change into or out of null on either side writes no
                ' entry.
                If IsDateNull(oldRsLastTrnDate) = False AndAlso IsDateNull(LastTrnDate) = False Then
                    ' LastTrnDate uses the same run-time comparison as WorkingDate, and the two
                    ' are checked independently. An edit that moves both dates writes two entries,
                    ' WorkingDate first.
                    If oldRsLastTrnDate <> LastTrnDate Then
                        bDataChanged = True
                        objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LastTrnDate", oldRsLastTrnDate, "Old LastTrnDate : " & oldRsLastTrnDate, LastTrnDate, "New LastTrnDate : " & LastTrnDate, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                End If
                If oldRsSystemLock <> SystemLock Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SystemLock", oldRsSystemLock, "Old SystemLock : " & oldRsSystemLock, SystemLock, "New SystemLock : " & SystemLock, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsTerminals <> Terminals Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Terminals", oldRsTerminals, "Old Terminals : " & oldRsTerminals, Terminals, "New Terminals : " & Terminals, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsVoucherNumber <> VoucherNumber Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "VoucherNumber", oldRsVoucherNumber, "Old VoucherNumber : " & oldRsVoucherNumber, VoucherNumber, "New VoucherNumber : " & VoucherNumber, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Decimal comparison again: a value that differs only in trailing zeros is not
                ' treated as a change.
                If oldRsMaxSlipWithdraw <> MaxSlipWithdraw Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MaxSlipWithdraw", oldRsMaxSlipWithdraw, "Old MaxSlipWithdraw : " & oldRsMaxSlipWithdraw, MaxSlipWithdraw, "New MaxSlipWithdraw : " & MaxSlipWithdraw, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsChequeBookStock <> ChequeBookStock Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ChequeBookStock", oldRsChequeBookStock, "Old ChequeBookStock : " & oldRsChequeBookStock, ChequeBookStock, "New ChequeBookStock : " & ChequeBookStock, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsNomineeNo <> NomineeNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "NomineeNo", oldRsNomineeNo, "Old NomineeNo : " & oldRsNomineeNo, NomineeNo, "New NomineeNo : " & NomineeNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsGLAcForHoFloppy <> GLAcForHoFloppy Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "GLAcForHoFloppy", oldRsGLAcForHoFloppy, "Old GLAcForHoFloppy : " & oldRsGLAcForHoFloppy, GLAcForHoFloppy, "New GLAcForHoFloppy : " & GLAcForHoFloppy, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCodeForHoFloppy <> CodeForHoFloppy Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CodeForHoFloppy", oldRsCodeForHoFloppy, "Old CodeForHoFloppy : " & oldRsCodeForHoFloppy, CodeForHoFloppy, "New CodeForHoFloppy : " & CodeForHoFloppy, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCashierWindowOption <> CashierWindowOption Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CashierWindowOption", oldRsCashierWindowOption, "Old CashierWindowOption : " & oldRsCashierWindowOption, CashierWindowOption, "New CashierWindowOption : " & CashierWindowOption, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBalanceTransferHO <> BalanceTransferHO Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BalanceTransferHO", oldRsBalanceTransferHO, "Old BalanceTransferHO : " & oldRsBalanceTransferHO, BalanceTransferHO, "New BalanceTransferHO : " & BalanceTransferHO, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsInd7IntPrintingFormat <> Ind7IntPrintingFormat Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "Ind7IntPrintingFormat", oldRsInd7IntPrintingFormat, "Old Ind7IntPrintingFormat : " & oldRsInd7IntPrintingFormat, Ind7IntPrintingFormat, "New Ind7IntPrintingFormat : " & Ind7IntPrintingFormat, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsPassBookPrintingFormat <> PassBookPrintingFormat Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "PassBookPrintingFormat", oldRsPassBookPrintingFormat, "Old PassBookPrintingFormat : " & oldRsPassBookPrintingFormat, PassBookPrintingFormat, "New PassBookPrintingFormat : " & PassBookPrintingFormat, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMislaForFriday <> MislaForFriday Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MislaForFriday", oldRsMislaForFriday, "Old MislaForFriday : " & oldRsMislaForFriday, MislaForFriday, "New MislaForFriday : " & MislaForFriday, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same Decimal rule: 25000.00 and 25000 compare equal and log nothing.
                If oldRsTellerLimit <> TellerLimit Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "TellerLimit", oldRsTellerLimit, "Old TellerLimit : " & oldRsTellerLimit, TellerLimit, "New TellerLimit : " & TellerLimit, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' MISBranchCode is text, unlike the numeric Code, so surrounding spaces count.
                ' "12" and "12 " differ and write an entry, while the same digits typed without
                ' spaces write nothing.
                If oldRsMISBranchCode <> MISBranchCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MISBranchCode", oldRsMISBranchCode, "Old MISBranchCode : " & oldRsMISBranchCode, MISBranchCode, "New MISBranchCode : " & MISBranchCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMaintainanceMode <> MaintainanceMode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MaintainanceMode", oldRsMaintainanceMode, "Old MaintainanceMode : " & oldRsMaintainanceMode, MaintainanceMode, "New MaintainanceMode : " & MaintainanceMode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBrWiseClgApplicable <> BrWiseClgApplicable Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BrWiseClgApplicable", oldRsBrWiseClgApplicable, "Old BrWiseClgApplicable : " & oldRsBrWiseClgApplicable, BrWiseClgApplicable, "New BrWiseClgApplicable : " & BrWiseClgApplicable, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBankCodeDuringClg <> BankCodeDuringClg Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BankCodeDuringClg", oldRsBankCodeDuringClg, "Old BankCodeDuringClg : " & oldRsBankCodeDuringClg, BankCodeDuringClg, "New BankCodeDuringClg : " & BankCodeDuringClg, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsSingleChqSlipTotalEntry <> SingleChqSlipTotalEntry Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SingleChqSlipTotalEntry", oldRsSingleChqSlipTotalEntry, "Old SingleChqSlipTotalEntry : " & oldRsSingleChqSlipTotalEntry, SingleChqSlipTotalEntry, "New SingleChqSlipTotalEntry : " & SingleChqSlipTotalEntry, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsInwardClgWithChqNo <> InwardClgWithChqNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "InwardClgWithChqNo", oldRsInwardClgWithChqNo, "Old InwardClgWithChqNo : " & oldRsInwardClgWithChqNo, InwardClgWithChqNo, "New InwardClgWithChqNo : " & InwardClgWithChqNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                ' The history records this field as FloppyForOutWardClg, with a capital W, so text
                ' matching on the field name must allow for that case.
                If oldRsFloppyForOutwardClg <> FloppyForOutwardClg Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "FloppyForOutWardClg", oldRsFloppyForOutwardClg, "Old FloppyForOutWardClg : " & oldRsFloppyForOutwardClg, FloppyForOutwardClg, "New FloppyForOutWardClg : " & FloppyForOutwardClg, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsClgFloppyBrCode <> ClgFloppyBrCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClgFloppyBrCode", oldRsClgFloppyBrCode, "Old ClgFloppyBrCode : " & oldRsClgFloppyBrCode, ClgFloppyBrCode, "New ClgFloppyBrCode : " & ClgFloppyBrCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsHomeClgHODrSchdNo <> HomeClgHODrSchdNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "HomeClgHODrSchdNo", oldRsHomeClgHODrSchdNo, "Old HomeClgHODrSchdNo : " & oldRsHomeClgHODrSchdNo, HomeClgHODrSchdNo, "New HomeClgHODrSchdNo : " & HomeClgHODrSchdNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsLocalClgSchFormat <> LocalClgSchFormat Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LocalClgSchFormat", oldRsLocalClgSchFormat, "Old LocalClgSchFormat : " & oldRsLocalClgSchFormat, LocalClgSchFormat, "New LocalClgSchFormat : " & LocalClgSchFormat, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If oldRsHomeClgSchFormat <> HomeClgSchFormat Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "HomeClgSchFormat", oldRsHomeClgSchFormat, "Old HomeClgSchFormat : " & oldRsHomeClgSchFormat, HomeClgSchFormat, "New HomeClgSchFormat : " & HomeClgSchFormat, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' The column read is ClgPresentationDate, but the history records the field as
                ' ClgPresentationDt.
                If tmpClgPresentationDt <> ClgPresentationDt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClgPresentationDt", tmpClgPresentationDt, "Old ClgPresentationDt : " & tmpClgPresentationDt, ClgPresentationDt, "New ClgPresentationDt : " & ClgPresentationDt, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsSameDayClgPosting <> SameDayClgPosting Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SameDayClgPosting", oldRsSameDayClgPosting, "Old SameDayClgPosting : " & oldRsSameDayClgPosting, SameDayClgPosting, "New SameDayClgPosting : " & SameDayClgPosting, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsClgPosting <> ClgPosting Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClgPosting", oldRsClgPosting, "Old ClgPosting : " & oldRsClgPosting, ClgPosting, "New ClgPosting : " & ClgPosting, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMICRFloppyBankCode <> MICRFloppyBankCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MICRFloppyBankCode", oldRsMICRFloppyBankCode, "Old MICRFloppyBankCode : " & oldRsMICRFloppyBankCode, MICRFloppyBankCode, "New MICRFloppyBankCode : " & MICRFloppyBankCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' The column read is TrnInLot, but the history records the field as
                ' TransactionInLot. Searches by column name will not match these entries.
                If oldRsTransactionInLot <> TransactionInLot Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "TransactionInLot", oldRsTransactionInLot, "Old TransactionInLot : " & oldRsTransactionInLot, TransactionInLot, "New TransactionInLot : " & TransactionInLot, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If oldRsFloppyForInwardClg <> FloppyForInwardClg Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "FloppyForInwardClg", oldRsFloppyForInwardClg, "Old FloppyForInwardClg : " & oldRsFloppyForInwardClg, FloppyForInwardClg, "New FloppyForInwardClg : " & FloppyForInwardClg, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsOutWdHomeClgSubTrCode <> OutWdHomeClgSubTrCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "OutWdHomeClgSubTrCode", oldRsOutWdHomeClgSubTrCode, "Old OutWdHomeClgSubTrCode : " & oldRsOutWdHomeClgSubTrCode, OutWdHomeClgSubTrCode, "New OutWdHomeClgSubTrCode : " & OutWdHomeClgSubTrCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' OutWdHomeClgSubTrCode and this OutWdHomeClgBrCode are both held as text,
                ' although most branch codes here are numeric. "7" and "007" are therefore
                ' different values for these two fields and produce an entry.
                If oldRsOutWdHomeClgBrCode <> OutWdHomeClgBrCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "OutWdHomeClgBrCode", oldRsOutWdHomeClgBrCode, "Old OutWdHomeClgBrCode : " & oldRsOutWdHomeClgBrCode, OutWdHomeClgBrCode, "New OutWdHomeClgBrCode : " & OutWdHomeClgBrCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsClgApplNoForHVClg <> ClgApplNoForHVClg Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClgApplNoForHVClg", oldRsClgApplNoForHVClg, "Old ClgApplNoForHVClg : " & oldRsClgApplNoForHVClg, ClgApplNoForHVClg, "New ClgApplNoForHVClg : " & ClgApplNoForHVClg, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same Decimal rule for the high-value amount: scale differences alone never
                ' produce an entry.
                If oldRsHighValueClgAmount <> HighValueClgAmount Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "HighValueClgAmount", oldRsHighValueClgAmount, "Old HighValueClgAmount : " & oldRsHighValueClgAmount, HighValueClgAmount, "New HighValueClgAmount : " & HighValueClgAmount, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsOutWdClgRecordAppend <> OutWdClgRecordAppend Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "OutWdClgRecordAppend", oldRsOutWdClgRecordAppend, "Old OutWdClgRecordAppend : " & oldRsOutWdClgRecordAppend, OutWdClgRecordAppend, "New OutWdClgRecordAppend : " & OutWdClgRecordAppend, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsNotAvailLocalClearing <> NotAvailLocalClearing Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "NotAvailLocalClearing", oldRsNotAvailLocalClearing, "Old NotAvailLocalClearing : " & oldRsNotAvailLocalClearing, NotAvailLocalClearing, "New NotAvailLocalClearing : " & NotAvailLocalClearing, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                If oldRsSelfBankClg <> SelfBankClg Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SelfBankClg", oldRsSelfBankClg, "Old SelfBankClg : " & oldRsSelfBankClg, SelfBankClg, "New SelfBankClg : " & SelfBankClg, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsSelfBranchClg <> SelfBranchClg Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SelfBranchClg", oldRsSelfBranchClg, "Old SelfBranchClg : " & oldRsSelfBranchClg, SelfBranchClg, "New SelfBranchClg : " & SelfBranchClg, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' MICR is an Integer compared numerically, while MICRForDisp near the end is
                ' compared as text. The two are independent fields, so changing one never logs the
                ' other.
                If oldRsMICR <> MICR Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MICR", oldRsMICR, "Old MICR : " & oldRsMICR, MICR, "New MICR : " & MICR, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' The column read is CrClgChqRetPerc, but the history records the field as
                ' CrClgChqRetPercentage.
                If oldRsCrClgChqRetPercentage <> CrClgChqRetPercentage Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CrClgChqRetPercentage", oldRsCrClgChqRetPercentage, "Old CrClgChqRetPercentage : " & oldRsCrClgChqRetPercentage, CrClgChqRetPercentage, "New CrClgChqRetPercentage : " & CrClgChqRetPercentage, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same Decimal rule for the minimum and maximum return amounts, here and in the
                ' next block.
                If oldRsCrClgChqRetMinAmt <> CrClgChqRetMinAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CrClgChqRetMinAmt", oldRsCrClgChqRetMinAmt, "Old CrClgChqRetMinAmt : " & oldRsCrClgChqRetMinAmt, CrClgChqRetMinAmt, "New CrClgChqRetMinAmt : " & CrClgChqRetMinAmt, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCrClgChqRetMaxAmt <> CrClgChqRetMaxAmt Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CrClgChqRetMaxAmt", oldRsCrClgChqRetMaxAmt, "Old CrClgChqRetMaxAmt : " & oldRsCrClgChqRetMaxAmt, CrClgChqRetMaxAmt, "New CrClgChqRetMaxAmt : " & CrClgChqRetMaxAmt, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Held as Double. Whole numbers up to 9,007,199,254,740,992 compare exactly. Above
                ' that, two different transaction numbers can round to the same Double and produce
                ' no entry.
                If oldRsLastRemitTransNo <> LastRemitTransNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LastRemitTransNo", oldRsLastRemitTransNo, "Old LastRemitTransNo : " & oldRsLastRemitTransNo, LastRemitTransNo, "New LastRemitTransNo : " & LastRemitTransNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                ' Compared on the enum's underlying value, so a null stored BrType, read as 0,
                ' differs from any new non-zero type.
                If oldRsBrType1 <> BrType Then
                    ' Concatenating an enum with & converts it through its underlying integer. The
                    ' readable texts therefore show numbers, such as "Old BrType : 2", not member
                    ' names. The same holds for WANConnected, HODesignatedStatus, AllowPostingAtHO
                    ' and AllowPostingAtBranch below.
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BrType", oldRsBrType1, "Old BrType : " & oldRsBrType1, BrType, "New BrType : " & BrType, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCoreBankingStatus <> CoreBankingStatus Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CoreBankingStatus", oldRsCoreBankingStatus, "Old CoreBankingStatus : " & oldRsCoreBankingStatus, CoreBankingStatus, "New CoreBankingStatus : " & CoreBankingStatus, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsWANConnected <> WANConnected Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "WANConnected", oldRsWANConnected, "Old WANConnected : " & oldRsWANConnected, WANConnected, "New WANConnected : " & WANConnected, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBrServerStatus <> BrServerStatus Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BrServerStatus", oldRsBrServerStatus, "Old BrServerStatus : " & oldRsBrServerStatus, BrServerStatus, "New BrServerStatus : " & BrServerStatus, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' RouterIP is compared as text, so the same address written with extra spaces or
                ' leading zeros counts as a change.
                If oldRsRouterIP <> RouterIP Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "RouterIP", oldRsRouterIP, "Old RouterIP : " & oldRsRouterIP, RouterIP, "New RouterIP : " & RouterIP, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsHODesignatedStatus <> HODesignatedStatus Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "HODesignatedStatus", oldRsHODesignatedStatus, "Old HODesignatedStatus : " & oldRsHODesignatedStatus, HODesignatedStatus, "New HODesignatedStatus : " & HODesignatedStatus, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCanExecuteDayEnd <> CanExecuteDayEnd Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CanExecuteDayEnd", oldRsCanExecuteDayEnd, "Old CanExecuteDayEnd : " & oldRsCanExecuteDayEnd, CanExecuteDayEnd, "New CanExecuteDayEnd : " & CanExecuteDayEnd, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' ParentBranch is a Long read from its own column, while NodalBrParentcode is read
                ' through GetIntegerValue further down. Each is compared and logged on its own, so
                ' changing both in one edit writes two entries.
                If oldRsParentBranch <> ParentBranch Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ParentBranch", oldRsParentBranch, "Old ParentBranch : " & oldRsParentBranch, ParentBranch, "New ParentBranch : " & ParentBranch, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCanIssueDD <> CanIssueDD Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CanIssueDD", oldRsCanIssueDD, "Old CanIssueDD : " & oldRsCanIssueDD, CanIssueDD, "New CanIssueDD : " & CanIssueDD, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' CanIssueDD and DDCanBeIssueOn are checked one after the other. Switching
                ' CanIssueDD from 0 to 1 and setting DDCanBeIssueOn in the same edit writes two
                ' entries. CanIssuePO and POCanBeIssueOn below pair up the same way.
                If oldRsDDCanBeIssueOn <> DDCanBeIssueOn Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "DDCanBeIssueOn", oldRsDDCanBeIssueOn, "Old DDCanBeIssueOn : " & oldRsDDCanBeIssueOn, DDCanBeIssueOn, "New DDCanBeIssueOn : " & DDCanBeIssueOn, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsHaveOnSiteATM <> HaveOnSiteATM Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "HaveOnSiteATM", oldRsHaveOnSiteATM, "Old HaveOnSiteATM : " & oldRsHaveOnSiteATM, HaveOnSiteATM, "New HaveOnSiteATM : " & HaveOnSiteATM, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCanIssuePO <> CanIssuePO Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CanIssuePO", oldRsCanIssuePO, "Old CanIssuePO : " & oldRsCanIssuePO, CanIssuePO, "New CanIssuePO : " & CanIssuePO, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsPOCanBeIssueOn <> POCanBeIssueOn Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "POCanBeIssueOn", oldRsPOCanBeIssueOn, "Old POCanBeIssueOn : " & oldRsPOCanBeIssueOn, POCanBeIssueOn, "New POCanBeIssueOn : " & POCanBeIssueOn, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsAllowDueDateChange <> AllowDueDateChange Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "AllowDueDateChange", oldRsAllowDueDateChange, "Old AllowDueDateChange : " & oldRsAllowDueDateChange, AllowDueDateChange, "New AllowDueDateChange : " & AllowDueDateChange, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsIsVATApplicable <> IsVATApplicable Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "IsVATApplicable", oldRsIsVATApplicable, "Old IsVATApplicable : " & oldRsIsVATApplicable, IsVATApplicable, "New IsVATApplicable : " & IsVATApplicable, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Compared on PostingStatusEnum's underlying value; a null stored flag, read as 0,
                ' matches a new value of 0.
                If oldRsAllowPostingAtHO <> AllowPostingAtHO Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "AllowPostingAtHO", oldRsAllowPostingAtHO, "Old AllowPostingAtHO : " & oldRsAllowPostingAtHO, AllowPostingAtHO, "New AllowPostingAtHO : " & AllowPostingAtHO, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same rule as AllowPostingAtHO for the branch-side posting flag.
                If oldRsAllowPostingAtBranch <> AllowPostingAtBranch Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "AllowPostingAtBranch", oldRsAllowPostingAtBranch, "Old AllowPostingAtBranch : " & oldRsAllowPostingAtBranch, AllowPostingAtBranch, "New AllowPostingAtBranch : " & AllowPostingAtBranch, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsNumberofChqsInOnePage <> NumberofChqsInOnePage Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "NumberofChqsInOnePage", oldRsNumberofChqsInOnePage, "Old NumberofChqsInOnePage : " & oldRsNumberofChqsInOnePage, NumberofChqsInOnePage, "New NumberofChqsInOnePage : " & NumberofChqsInOnePage, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' DBBackupPath is compared as text. Two spellings of one folder that differ only
                ' by a trailing separator, or by letter case under the default Binary compare,
                ' count as a change and write an entry.
                If oldRsDBBackupPath <> DBBackupPath Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "DBBackupPath", oldRsDBBackupPath, "Old DBBackupPath : " & oldRsDBBackupPath, DBBackupPath, "New DBBackupPath : " & DBBackupPath, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCurrencyCode <> CurrencyCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CurrencyCode", oldRsCurrencyCode, "Old CurrencyCode : " & oldRsCurrencyCode, CurrencyCode, "New CurrencyCode : " & CurrencyCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsTokenInputReqd <> TokenInputReqd Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "TokenInputReqd", oldRsTokenInputReqd, "Old TokenInputReqd : " & oldRsTokenInputReqd, TokenInputReqd, "New TokenInputReqd : " & TokenInputReqd, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBaseCCyForOthCCy <> BaseCCyForOthCCy Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BaseCCyForOthCCy", oldRsBaseCCyForOthCCy, "Old BaseCCyForOthCCy : " & oldRsBaseCCyForOthCCy, BaseCCyForOthCCy, "New BaseCCyForOthCCy : " & BaseCCyForOthCCy, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Held as Double, so the same exact-integer limit of 9,007,199,254,740,992 applies
                ' to this account number.
                If oldRsBaseCCyGLAcnoForOthCCy <> BaseCCyGLAcnoForOthCCy Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BaseCCyGLAcnoForOthCCy", oldRsBaseCCyGLAcnoForOthCCy, "Old BaseCCyGLAcnoForOthCCy : " & oldRsBaseCCyGLAcnoForOthCCy, BaseCCyGLAcnoForOthCCy, "New BaseCCyGLAcnoForOthCCy : " & BaseCCyGLAcnoForOthCCy, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' FIUCode is compared before BSRCode, the reverse of the order in which they are
                ' read. When both change, the FIUCode entry comes first.
                If oldRsFIUCode <> FIUCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "FIUCode", oldRsFIUCode, "Old FIUCode : " & oldRsFIUCode, FIUCode, "New FIUCode : " & FIUCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsBSRCode <> BSRCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BSRCode", oldRsBSRCode, "Old BSRCode : " & oldRsBSRCode, BSRCode, "New BSRCode : " & BSRCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsUserDeptWiseAutho <> UserDeptWiseAutho Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "UserDeptWiseAutho", oldRsUserDeptWiseAutho, "Old UserDeptWiseAutho : " & oldRsUserDeptWiseAutho, UserDeptWiseAutho, "New UserDeptWiseAutho : " & UserDeptWiseAutho, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsInstrDetEntByTeller <> InstrDetEntByTeller Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "InstrDetEntByTeller", oldRsInstrDetEntByTeller, "Old InstrDetEntByTeller : " & oldRsInstrDetEntByTeller, InstrDetEntByTeller, "New InstrDetEntByTeller : " & InstrDetEntByTeller, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same rule as WorkingDate: the comparison runs only when both sides are real
                ' dates, so gaining or losing a tally date is not logged.
                If IsDateNull(oldRsLastDenoTallyDate) = False AndAlso IsDateNull(LastDenoTallyDate) = False Then
                    If oldRsLastDenoTallyDate <> LastDenoTallyDate Then
                        bDataChanged = True
                        objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LastDenoTallyDate", oldRsLastDenoTallyDate, "Old LastDenoTallyDate : " & oldRsLastDenoTallyDate, LastDenoTallyDate, "New LastDenoTallyDate : " & LastDenoTallyDate, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                End If
                If oldRsLastChqNo <> LastChqNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LastChqNo", oldRsLastChqNo, "Old LastChqNo : " & oldRsLastChqNo, LastChqNo, "New LastChqNo : " & LastChqNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsServiceBranchCode <> ServiceBranchCode Then
                    bDataChanged = True
                    ' Only the readable label uses spaces. The field argument keeps the name
                    ' ServiceBranchCode, which is what identifies the entry.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ServiceBranchCode", oldRsServiceBranchCode, "Old Service Branch Code : " & oldRsServiceBranchCode, ServiceBranchCode, "New Service Branch Code: " & ServiceBranchCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMasCode <> MasCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MasCode", oldRsMasCode, "Old MasCode : " & oldRsMasCode, MasCode, "New MasCode: " & MasCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' KeyNo is compared after MasCode even though it is read before ServiceBranchCode;
                ' the order of entries follows the comparisons, not the reads.
                If oldRsKeyNo <> KeyNo Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "KeyNo", oldRsKeyNo, "Old KeyNo : " & oldRsKeyNo, KeyNo, "New KeyNo : " & KeyNo, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsCurrencyWiseAutho <> CurrencyWiseAutho Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "CurrencyWiseAutho", oldRsCurrencyWiseAutho, "Old CurrencyWiseAutho : " & oldRsCurrencyWiseAutho, CurrencyWiseAutho, "New CurrencyWiseAutho : " & CurrencyWiseAutho, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' ClosingTime is normalised on both sides first. Anything that is not a date,
                ' including DBNull and Nothing, becomes DateTime.MinValue. Two missing times then
                ' compare equal and log nothing. A null stored time against a new 18:00 differs
                ' and is logged.
                If IsDate(ClosingTime) = False Then
                    ' IsDate returns False for text it cannot read as a date or time. A new
                    ' ClosingTime holding such text is treated exactly like no time, so against a
                    ' stored null it compares equal and logs nothing.
                    objCheckDate = System.DateTime.MinValue
                Else
                    ' When IsDate accepts ClosingTime, the value is kept in whatever form it has,
                    ' text included, and becomes a Date only at the CDate call below. CDate then
                    ' compares complete date-and-time values, so the date part counts as well as
                    ' the clock time.
                    objCheckDate = ClosingTime
                End If
                If IsDate(oldRsClosingTime) = False Then
                    ' Only the local oldRsClosingTime is overwritten here. The ClosingTime column
                    ' in rsMain keeps its original stored value for any later read of the row.
                    oldRsClosingTime = System.DateTime.MinValue
                End If
                ' CDate relies on both sides having been forced to a date just above. Without that
                ' step, CDate on DBNull raises InvalidCastException and the whole method fails
                ' through the Catch.
                If CDate(oldRsClosingTime) <> CDate(objCheckDate) Then
                    ' The MinValue placeholder is replaced by an empty string, so the history
                    ' shows a blank old time instead of the first day of year one.
                    If IsDateNull(oldRsClosingTime) OrElse oldRsClosingTime = System.DateTime.MinValue Then oldRsClosingTime = ""
                    If IsDateNull(objCheckDate) OrElse objCheckDate = System.DateTime.MinValue Then objCheckDate = ""
                    ' Unlike most fields, the entry is added before bDataChanged is raised. If
                    ' AddChanges or CShort(CorrectedNode) throws here, this field leaves the flag
                    ' unchanged.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClosingTime", oldRsClosingTime, "Old ClosingTime : " & oldRsClosingTime, ClosingTime, "New ClosingTime : " & ClosingTime, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    bDataChanged = True
                End If
                If oldRsDualAuthoBrCode <> DualAuthoBrCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "DualAuthoBrCode", oldRsDualAuthoBrCode, "Old DualAuthoBrCode : " & oldRsDualAuthoBrCode, DualAuthoBrCode, "New DualAuthoBrCode : " & DualAuthoBrCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' The code list is compared as one string. Listing the same codes in another
                ' order, such as "A,B" becoming "B,A", counts as a change and writes an entry.
                If oldRsSMSReqCodeList <> SMSReqCodeList Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SMSReqCodeList", oldRsSMSReqCodeList, "Old SMSReqCodeList : " & oldRsSMSReqCodeList, SMSReqCodeList, "New SMSReqCodeList : " & SMSReqCodeList, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsSMSRespAddress <> SMSRespAddress Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "SMSRespAddress", oldRsSMSRespAddress, "Old SMSRespAddress : " & oldRsSMSRespAddress, SMSRespAddress, "New SMSRespAddress : " & SMSRespAddress, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsRTGSType <> RTGSType Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "RTGSType", oldRsRTGSType, "Old RTGSType : " & oldRsRTGSType, RTGSType, "New RTGSType : " & RTGSType, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' ClassIIIExpDate gets the same normalisation as ClosingTime: any non-date on
                ' either side becomes DateTime.MinValue, so two missing dates compare equal.
                If IsDate(ClassIIIExpDate) = False Then
                    tmpClassIIIExpDate = System.DateTime.MinValue
                Else
                    tmpClassIIIExpDate = ClassIIIExpDate
                End If
                If IsDate(oldRsClassIIIExpDate) = False Then
                    ' As with ClosingTime, only the local is overwritten, and the ClassIIIExpDate
                    ' column in rsMain keeps its stored value.
                    oldRsClassIIIExpDate = System.DateTime.MinValue
                End If
                ' The CDate calls depend on the normalisation above; without it, CDate on a DBNull
                ' column value raises InvalidCastException.
                If CDate(oldRsClassIIIExpDate) <> CDate(tmpClassIIIExpDate) Then
                    ' A stored date that was missing is logged as an empty string rather than the
                    ' MinValue placeholder.
                    If IsDateNull(oldRsClassIIIExpDate) OrElse oldRsClassIIIExpDate = System.DateTime.MinValue Then oldRsClassIIIExpDate = ""
                    If IsDateNull(tmpClassIIIExpDate) OrElse tmpClassIIIExpDate = System.DateTime.MinValue Then tmpClassIIIExpDate = ""
                    ' As with ClosingTime, the entry is added before bDataChanged is raised.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ClassIIIExpDate", oldRsClassIIIExpDate, "Old ClassIIIExpDate : " & oldRsClassIIIExpDate, ClassIIIExpDate, "New ClassIIIExpDate : " & ClassIIIExpDate, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    bDataChanged = True
                End If
                If oldRsBICCode <> BICCode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "BICCode", oldRsBICCode, "Old BICCode : " & oldRsBICCode, BICCode, "New BICCode : " & BICCode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                If oldRsMICRForDisp <> MICRForDisp Then
                    bDataChanged = True
                    ' The readable label says MICR For Display, while the field argument stays
                    ' MICRForDisp.
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MICRForDisp", oldRsMICRForDisp, "Old MICR For Display : " & oldRsMICRForDisp, MICRForDisp, "New MICR For Display : " & MICRForDisp, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                ' Read straight from rsMain through basGen helpers instead of a local. The same
                ' helper call supplies both the compared value and the logged old value, so the
                ' two always agree.
                If basGen.GetShortValue(rsMain.Rows(0).Item("NodalBrType")) <> NodalBrType Then
                    ' When the values differ, GetShortValue runs three times on the same column:
                    ' once for this test, then twice more for the logged value and its text. The
                    ' new NodalBrType is passed as is on both the value and text sides.
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "NodalBrType", basGen.GetShortValue(rsMain.Rows(0).Item("NodalBrType")), "Old NodalBrType : " & basGen.GetShortValue(rsMain.Rows(0).Item("NodalBrType")), NodalBrType, "New NodalBrType : " & NodalBrType, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same pattern as NodalBrType, converting through GetIntegerValue for both the
                ' comparison and the logged old value.
                If basGen.GetIntegerValue(rsMain.Rows(0).Item("NodalBrParentcode")) <> NodalBrParentcode Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "NodalBrParentcode", basGen.GetIntegerValue(rsMain.Rows(0).Item("NodalBrParentcode")), "Old NodalBrParentcode : " & basGen.GetIntegerValue(rsMain.Rows(0).Item("NodalBrParentcode")), NodalBrParentcode, "New NodalBrParentcode : " & NodalBrParentcode, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same pattern, with the stored AuditFreq converted through GetShortValue.
                If basGen.GetShortValue(rsMain.Rows(0).Item("AuditFreq")) <> AuditFreq Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "AuditFreq", basGen.GetShortValue(rsMain.Rows(0).Item("AuditFreq")), "Old AuditFreq : " & basGen.GetShortValue(rsMain.Rows(0).Item("AuditFreq")), AuditFreq, "New AuditFreq : " & AuditFreq, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Compared as dates only when both sides hold a date. Any other mix, except both
                ' sides empty, takes the Else branch, which compares the raw stored object instead.
                If IsDateNull(rsMain.Rows(0).Item("LastAuditDate")) = False AndAlso IsDateNull(LastAuditDate) = False Then
                    If CDate(rsMain.Rows(0).Item("LastAuditDate")) <> LastAuditDate Then
                        bDataChanged = True
                        ' The old value is passed as the raw column object, not the CDate result
                        ' used in the test, so the history receives whatever type the column
                        ' holds.
                        objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LastAuditDate", rsMain.Rows(0).Item("LastAuditDate"), "Old LastAuditDate : " & rsMain.Rows(0).Item("LastAuditDate"), LastAuditDate, "New LastAuditDate : " & LastAuditDate, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                ElseIf IsDateNull(rsMain.Rows(0).Item("LastAuditDate")) = False OrElse IsDateNull(LastAuditDate) = False Then
                    ' This assigns DateTime.MinValue to the LastAuditDate member of this object,
                    ' so the change outlasts the call. It gives the Equals test below a concrete
                    ' Date to compare against when the edited date is empty.
                    If IsDateNull(LastAuditDate) Then LastAuditDate = System.DateTime.MinValue
                    ' Equals compares the boxed column value with a Date. If the column holds
                    ' DBNull and a new date is set, DBNull.Equals of any Date is False, so an
                    ' entry is written. If the column holds a date and the new one was empty, the
                    ' stored date is compared with DateTime.MinValue, and an entry is written
                    ' unless the stored date is MinValue itself.
                    If (rsMain.Rows(0).Item("LastAuditDate").Equals(LastAuditDate)) = False Then
                        bDataChanged = True
                        ' Unlike the date branch above, the old value here is passed as ToString
                        ' text. A stored DBNull therefore arrives as an empty string, and a stored
                        ' date as its text in the current culture's format.
                        objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "LastAuditDate", rsMain.Rows(0).Item("LastAuditDate").ToString, "Old LastAuditDate : " & rsMain.Rows(0).Item("LastAuditDate"), LastAuditDate, "New LastAuditDate : " & LastAuditDate, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                End If
                ' Compared as a Short through GetShortValue but logged as the raw column text.
                ' DBNull.ToString gives an empty string, so a null stored value is logged as
                ' empty.
                If basGen.GetShortValue(rsMain.Rows(0).Item("ListerId")) <> ListerId Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "ListerId", rsMain.Rows(0).Item("ListerId").ToString, "Old ListerId : " & rsMain.Rows(0).Item("ListerId").ToString, ListerId, "New ListerId : " & ListerId, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Compared as text. DBNull.ToString is an empty string, so a null stored FPDBID
                ' and an empty new value compare equal and write no entry.
                If rsMain.Rows(0).Item("FPDBID").ToString <> FPDBId Then
                    ' The literal "FPDBID" and the member FPDBId differ only in case. VB
                    ' identifiers ignore case, but the string passed as the field name is exactly
                    ' "FPDBID". A stored number is compared through its ToString text, so a stored
                    ' 42 matches a new "42".
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "FPDBID", rsMain.Rows(0).Item("FPDBID").ToString, "Old FPDBID : " & rsMain.Rows(0).Item("FPDBID").ToString, FPDBId, "New FPDBID : " & FPDBId, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
                ' Same pattern: the stored value is converted through GetIntegerValue for both the
                ' comparison and the logged text.
                If basGen.GetIntegerValue(rsMain.Rows(0).Item("MaxTransferBatchTrn")) <> MaxTransferBatchTrn Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(FROMBRANCHCODE, iBatchID, "BranchMaster", "MaxTransferBatchTrn", basGen.GetIntegerValue(rsMain.Rows(0).Item("MaxTransferBatchTrn")), "Old MaxTransferBatchTrn : " & basGen.GetIntegerValue(rsMain.Rows(0).Item("MaxTransferBatchTrn")), MaxTransferBatchTrn, "New MaxTransferBatchTrn : " & MaxTransferBatchTrn, Code, 0, tmpDate, LastCorrectionOpr, LastCorrectionOpr, 1, CShort(CorrectedNode), DBNull.Value, Code, 0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            ' Every failure above is rethrown wrapped with this method's name, including an empty
            ' rsMain, a missing column, a failed date cast or an overflowing conversion. Fields
            ' compared before the failure may already have set bDataChanged and added entries to
            ' objChangeHistory.
            Throw basGen.LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
