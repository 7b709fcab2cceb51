' Copies the first row of the shared rsMain table into this branch object's properties and private
' mvar fields, one column per member. Each value passes through a null guard, so the object does
' not hold DBNull where a number or text is expected. Numeric members fall back to 0 and text
' members to an empty string. WorkingDate and LastTrnDate keep DBNull itself. Three date columns
' go through GetDateFromDB, and a few text columns use ToString.Trim instead of a guard.
' FillProperties relies on rsMain already being loaded by a query that returns every column named
' here, so it must run after that load and before any property is read.
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Utils
Imports Solroza.Banking.CBS.DBProcess

Partial Public Class bBranchMaster
    Inherits BusinessCommon
#Region "Class Events"

#Region "Private Methods & Functions"

    ''' <summary>
    ''' Precondition: rsMain must hold at least one row, because Rows(0) raises an
    ''' IndexOutOfRangeException on an empty table; any extra rows are ignored. Each column name
    ''' must also exist in the table, because DataRow.Item with an unknown name throws an
    ''' ArgumentException instead of returning null. Adding a line here therefore means adding the
    ''' column to the query that fills rsMain.
    ''' </summary>
    Private Sub FillProperties()

        ''''NOTE:-NEVER MIND NULL. USE isDBnull FUNCTION TO FIND THE VALUE. AND PLACE EMPTY STRING'
        ''''SO THAT THERE ARE NO WARNGS OR ERRORS FOR ILLEGAL IMPLICIT CASTINGS.

        Dim dRow As DataRow = rsMain.Rows(0)

        ' IIf is an ordinary function, so both the fallback and dRow.Item are evaluated on every
        ' call and the result comes back as Object. The assignment then converts it to the
        ' property's type at run time. For example, a NULL Code gives 0, while a stored Code of
        ' 105 passes through unchanged.
        Me.Code = IIf(IsDBNull(dRow.Item("Code")), 0, dRow.Item("Code"))
        ' Text columns use an empty-string fallback, so a NULL Name reads back as "" and callers
        ' cannot tell a missing value from a blank one. Unlike the SMS, MICRForDisp and FPDBId
        ' columns further down, these values are not trimmed, so any trailing spaces stored in the
        ' column remain.
        Me.Name = IIf(IsDBNull(dRow.Item("Name")), "", dRow.Item("Name"))
        Me.Address1 = IIf(IsDBNull(dRow.Item("Address1")), "", dRow.Item("Address1"))
        Me.Address2 = IIf(IsDBNull(dRow.Item("Address2")), "", dRow.Item("Address2"))
        Me.Address3 = IIf(IsDBNull(dRow.Item("Address3")), "", dRow.Item("Address3"))
        Me.City = IIf(IsDBNull(dRow.Item("City")), "", dRow.Item("City"))
        Me.StateCode = IIf(IsDBNull(dRow.Item("StateCode")), "", dRow.Item("StateCode"))
        Me.State = IIf(IsDBNull(dRow.Item("State")), "", dRow.Item("State"))


        Me.Pin = IIf(IsDBNull(dRow.Item("Pin")), "", dRow.Item("Pin"))


        Me.Phone1 = IIf(IsDBNull(dRow.Item("Phone1")), "", dRow.Item("Phone1"))
        Me.Phone2 = IIf(IsDBNull(dRow.Item("Phone2")), "", dRow.Item("Phone2"))
        Me.Fax = IIf(IsDBNull(dRow.Item("Fax")), "", dRow.Item("Fax"))
        Me.Telex = IIf(IsDBNull(dRow.Item("Telex")), "", dRow.Item("Telex"))
        Me.TelGraph = IIf(IsDBNull(dRow.Item("TelGraph")), "", dRow.Item("TelGraph"))
        ' The column name here is written in lowercase. DataRow lookup by name ignores case when
        ' no two columns differ only by case, so it still matches a column named EMail.
        Me.EMail = IIf(IsDBNull(dRow.Item("email")), "", dRow.Item("email"))
        Me.IP = IIf(IsDBNull(dRow.Item("IP")), "", dRow.Item("IP"))
        Me.Port = IIf(IsDBNull(dRow.Item("Port")), "", dRow.Item("Port"))
        ' The protection numbers, advice number, COT amounts and DDLimit all default to 0 when
        ' NULL. Code reading them sees zero rather than an absent value.
        Me.DDProtectionNo = IIf(IsDBNull(dRow.Item("DDProtectionNo")), 0, dRow.Item("DDProtectionNo"))
        Me.MTProtection = IIf(IsDBNull(dRow.Item("MTProtection")), 0, dRow.Item("MTProtection"))
        Me.TTProtection = IIf(IsDBNull(dRow.Item("TTProtection")), 0, dRow.Item("TTProtection"))
        Me.AdviceNo = IIf(IsDBNull(dRow.Item("AdviceNo")), 0, dRow.Item("AdviceNo"))
        Me.COTCredit = IIf(IsDBNull(dRow.Item("COTCredit")), 0, dRow.Item("COTCredit"))
        Me.COTDebit = IIf(IsDBNull(dRow.Item("COTDebit")), 0, dRow.Item("COTDebit"))
        Me.DDLimit = IIf(IsDBNull(dRow.Item("DDLimit")), 0, dRow.Item("DDLimit"))

        Me.AlphaCode = IIf(IsDBNull(dRow.Item("AlphaCode")), "", dRow.Item("AlphaCode"))
        Me.RegionCode = IIf(IsDBNull(dRow.Item("RegionCode")), 0, dRow.Item("RegionCode"))
        Me.CityCode = IIf(IsDBNull(dRow.Item("CityCode")), 0, dRow.Item("CityCode"))

        ' BranchType is set to 0 on every load without reading the row. The stored branch type
        ' reaches the object only through BrType further down.
        Me.BranchType = 0
        Me.BranchGrade = IIf(IsDBNull(dRow.Item("BranchGrade")), "", dRow.Item("BranchGrade"))
        Me.RBIClearingCode = IIf(IsDBNull(dRow.Item("RBIClearingCode")), 0, dRow.Item("RBIClearingCode"))
        Me.MICRStatusCode = IIf(IsDBNull(dRow.Item("MICRStatusCode")), 0, dRow.Item("MICRStatusCode"))
        Me.Holiday = IIf(IsDBNull(dRow.Item("Holiday")), 0, dRow.Item("Holiday"))
        Me.TimeSting = IIf(IsDBNull(dRow.Item("TimeSting")), "", dRow.Item("TimeSting"))
        Me.ClearingZone = IIf(IsDBNull(dRow.Item("ClearingZone")), 0, dRow.Item("ClearingZone"))
        ' WorkingDate and LastTrnDate keep DBNull.Value when NULL instead of a substitute date, so
        ' the receiving members must be able to hold DBNull. Any code using them has to test
        ' IsDBNull before treating them as dates.
        Me.WorkingDate = IIf(IsDBNull(dRow.Item("WorkingDate")), DBNull.Value, dRow.Item("WorkingDate"))
        Me.LastTrnDate = IIf(IsDBNull(dRow.Item("LastTrnDate")), DBNull.Value, dRow.Item("LastTrnDate"))
        ' SystemLock, Terminals and VoucherNumber default to 0 when NULL, so a NULL SystemLock
        ' reads the same as a stored 0.
        Me.SystemLock = IIf(IsDBNull(dRow.Item("SystemLock")), 0, dRow.Item("SystemLock"))
        Me.Terminals = IIf(IsDBNull(dRow.Item("Terminals")), 0, dRow.Item("Terminals"))
        Me.VoucherNumber = IIf(IsDBNull(dRow.Item("VoucherNumber")), 0, dRow.Item("VoucherNumber"))
        Me.MaxSlipWithdraw = IIf(IsDBNull(dRow.Item("MaxSlipWithdraw")), 0, dRow.Item("MaxSlipWithdraw"))
        Me.ChequeBookStock = IIf(IsDBNull(dRow.Item("ChequeBookStock")), 0, dRow.Item("ChequeBookStock"))
        Me.NomineeNo = IIf(IsDBNull(dRow.Item("NomineeNo")), 0, dRow.Item("NomineeNo"))
        Me.GLAcForHoFloppy = IIf(IsDBNull(dRow.Item("GLAcForHoFloppy")), 0, dRow.Item("GLAcForHoFloppy"))
        Me.CodeForHoFloppy = IIf(IsDBNull(dRow.Item("CodeForHoFloppy")), "", dRow.Item("CodeForHoFloppy"))
        Me.CashierWindowOption = IIf(IsDBNull(dRow.Item("CashierWindowOption")), 0, dRow.Item("CashierWindowOption"))
        Me.BalanceTransferHO = IIf(IsDBNull(dRow.Item("BalanceTransferHO")), 0, dRow.Item("BalanceTransferHO"))
        Me.Ind7IntPrintingFormat = IIf(IsDBNull(dRow.Item("Ind7IntPrintingFormat")), 0, dRow.Item("Ind7IntPrintingFormat"))
        Me.PassBookPrintingFormat = IIf(IsDBNull(dRow.Item("PassBookPrintingFormat")), 0, dRow.Item("PassBookPrintingFormat"))
        Me.MislaForFriday = IIf(IsDBNull(dRow.Item("MislaForFriday")), 0, dRow.Item("MislaForFriday"))
        Me.TellerLimit = IIf(IsDBNull(dRow.Item("TellerLimit")), 0, dRow.Item("TellerLimit"))
        Me.MISBranchCode = IIf(IsDBNull(dRow.Item("MISBranchCode")), "", dRow.Item("MISBranchCode"))
        Me.MaintainanceMode = IIf(IsDBNull(dRow.Item("MaintainanceMode")), 0, dRow.Item("MaintainanceMode"))
        Me.BrWiseClgApplicable = IIf(IsDBNull(dRow.Item("BrWiseClgApplicable")), 0, dRow.Item("BrWiseClgApplicable"))
        Me.BankCodeDuringClg = IIf(IsDBNull(dRow.Item("BankCodeDuringClg")), 0, dRow.Item("BankCodeDuringClg"))
        Me.SingleChqSlipTotalEntry = IIf(IsDBNull(dRow.Item("SingleChqSlipTotalEntry")), 0, dRow.Item("SingleChqSlipTotalEntry"))
        Me.InwardClgWithChqNo = IIf(IsDBNull(dRow.Item("InwardClgWithChqNo")), 0, dRow.Item("InwardClgWithChqNo"))
        Me.FloppyForOutwardClg = IIf(IsDBNull(dRow.Item("FloppyForOutwardClg")), 0, dRow.Item("FloppyForOutwardClg"))
        Me.ClgFloppyBrCode = IIf(IsDBNull(dRow.Item("ClgFloppyBrCode")), 0, dRow.Item("ClgFloppyBrCode"))
        Me.HomeClgHODrSchdNo = IIf(IsDBNull(dRow.Item("HomeClgHODrSchdNo")), 0, dRow.Item("HomeClgHODrSchdNo"))
        Me.LocalClgSchFormat = IIf(IsDBNull(dRow.Item("LocalClgSchFormat")), 0, dRow.Item("LocalClgSchFormat"))
        Me.HomeClgSchFormat = IIf(IsDBNull(dRow.Item("HomeClgSchFormat")), 0, dRow.Item("HomeClgSchFormat"))
        ' Several property names differ from their columns. ClgPresentationDt reads
        ' ClgPresentationDate, TransactionInLot reads TrnInLot, and CrClgChqRetPercentage reads
        ' CrClgChqRetPerc. Renaming either side means updating this mapping.
        Me.ClgPresentationDt = IIf(IsDBNull(dRow.Item("ClgPresentationDate")), "", dRow.Item("ClgPresentationDate"))
        Me.SameDayClgPosting = IIf(IsDBNull(dRow.Item("SameDayClgPosting")), 0, dRow.Item("SameDayClgPosting"))
        Me.ClgPosting = IIf(IsDBNull(dRow.Item("ClgPosting")), 0, dRow.Item("ClgPosting"))
        Me.MICRFloppyBankCode = IIf(IsDBNull(dRow.Item("MICRFloppyBankCode")), 0, dRow.Item("MICRFloppyBankCode"))
        Me.TransactionInLot = IIf(IsDBNull(dRow.Item("TrnInLot")), 0, dRow.Item("TrnInLot"))
        Me.FloppyForInwardClg = IIf(IsDBNull(dRow.Item("FloppyForInwardClg")), 0, dRow.Item("FloppyForInwardClg"))
        Me.OutWdHomeClgSubTrCode = IIf(IsDBNull(dRow.Item("OutWdHomeClgSubTrCode")), "", dRow.Item("OutWdHomeClgSubTrCode"))
        Me.OutWdHomeClgBrCode = IIf(IsDBNull(dRow.Item("OutWdHomeClgBrCode")), "", dRow.Item("OutWdHomeClgBrCode"))
        Me.ClgApplNoForHVClg = IIf(IsDBNull(dRow.Item("ClgApplNoForHVClg")), 0, dRow.Item("ClgApplNoForHVClg"))
        Me.HighValueClgAmount = IIf(IsDBNull(dRow.Item("HighValueClgAmount")), 0, dRow.Item("HighValueClgAmount"))
        Me.OutWdClgRecordAppend = IIf(IsDBNull(dRow.Item("OutWdClgRecordAppend")), 0, dRow.Item("OutWdClgRecordAppend"))
        Me.NotAvailLocalClearing = IIf(IsDBNull(dRow.Item("NotAvailLocalClearing")), 0, dRow.Item("NotAvailLocalClearing"))
        Me.RTGSType = IIf(IsDBNull(dRow.Item("RTGSType")), 0, dRow.Item("RTGSType"))
        ' This guard tests IsDate rather than IsDBNull. NULL and any value that does not parse as
        ' a date both become "", while a valid date passes through as stored.
        Me.ClassIIIExpDate = IIf(Not IsDate(dRow.Item("ClassIIIExpDate")), "", dRow.Item("ClassIIIExpDate"))
        Me.BICCode = IIf(IsDBNull(dRow.Item("BICCode")), "", dRow.Item("BICCode"))
        Me.SelfBankClg = IIf(IsDBNull(dRow.Item("SelfBankClg")), 0, dRow.Item("SelfBankClg"))
        Me.SelfBranchClg = IIf(IsDBNull(dRow.Item("SelfBranchClg")), 0, dRow.Item("SelfBranchClg"))
        Me.MICR = IIf(IsDBNull(dRow.Item("MICR")), 0, dRow.Item("MICR"))
        Me.CrClgChqRetPercentage = IIf(IsDBNull(dRow.Item("CrClgChqRetPerc")), 0, dRow.Item("CrClgChqRetPerc"))
        Me.CrClgChqRetMinAmt = IIf(IsDBNull(dRow.Item("CrClgChqRetMinAmt")), 0, dRow.Item("CrClgChqRetMinAmt"))
        Me.CrClgChqRetMaxAmt = IIf(IsDBNull(dRow.Item("CrClgChqRetMaxAmt")), 0, dRow.Item("CrClgChqRetMaxAmt"))
        Me.LastRemitTransNo = IIf(IsDBNull(dRow.Item("LastRemitTransNo")), 0, dRow.Item("LastRemitTransNo"))
        ' BrType carries the branch type column from the table, because BranchType above is always
        ' forced to 0.
        Me.BrType = IIf(IsDBNull(dRow.Item("BrType")), 0, dRow.Item("BrType"))
        Me.CoreBankingStatus = IIf(IsDBNull(dRow.Item("CoreBankingStatus")), 0, dRow.Item("CoreBankingStatus"))
        Me.WANConnected = IIf(IsDBNull(dRow.Item("WANConnected")), 0, dRow.Item("WANConnected"))
        Me.BrServerStatus = IIf(IsDBNull(dRow.Item("BrServerStatus")), 0, dRow.Item("BrServerStatus"))
        Me.RouterIP = IIf(IsDBNull(dRow.Item("RouterIP")), "", dRow.Item("RouterIP"))
        Me.HODesignatedStatus = IIf(IsDBNull(dRow.Item("HODesignatedStatus")), 0, dRow.Item("HODesignatedStatus"))

        'added on 13.06.2006
        Me.CanExecuteDayEnd = IIf(IsDBNull(dRow.Item("CanExecuteDayEnd")), 0, dRow.Item("CanExecuteDayEnd"))
        Me.ParentBranch = IIf(IsDBNull(dRow.Item("ParentBranch")), 0, dRow.Item("ParentBranch"))
        'added on 13.06.2006

        'added on 12-08-2006
        Me.CanIssueDD = IIf(IsDBNull(dRow.Item("CanIssueDD")), 0, dRow.Item("CanIssueDD"))
        ' The DD and PO issuing flags, and the values for when each can be issued, default to 0
        ' when NULL, the same as the day-end and parent-branch members above.
        Me.DDCanBeIssueOn = IIf(IsDBNull(dRow.Item("DDCanBeIssueOn")), 0, dRow.Item("DDCanBeIssueOn"))
        Me.HaveOnSiteATM = IIf(IsDBNull(dRow.Item("HaveOnSiteATM")), 0, dRow.Item("HaveOnSiteATM"))
        Me.CanIssuePO = IIf(IsDBNull(dRow.Item("CanIssuePO")), 0, dRow.Item("CanIssuePO"))
        Me.POCanBeIssueOn = IIf(IsDBNull(dRow.Item("POCanBeIssueOn")), 0, dRow.Item("POCanBeIssueOn"))
        'added on 12-08-2006

        'added on 07-11-2006
        Me.AllowDueDateChange = IIf(IsDBNull(dRow.Item("AllowDueDateChange")), 0, dRow.Item("AllowDueDateChange"))
        'added on 07-11-2006

        'added on 10-11-2006
        Me.IsVATApplicable = IIf(IsDBNull(dRow.Item("IsVATApplicable")), 0, dRow.Item("IsVATApplicable"))
        'added on 10-11-2006

        'added on 7-apr-2008
        Me.AllowPostingAtHO = IIf(IsDBNull(dRow.Item("allowpostingatho")), 0, dRow.Item("allowpostingatho"))
        ' The HO and branch posting flags are read from lowercase column names, which match
        ' through the same case-insensitive lookup used for email.
        Me.AllowPostingAtBranch = IIf(IsDBNull(dRow.Item("allowpostingatbranch")), 0, dRow.Item("allowpostingatbranch"))
        'added on 7-apr-2008


        'added on billpayment 14.10.2009
        mvarNumberofChqsInOnePage = IIf(IsDBNull(dRow.Item("NumberofChqsInOnePage")), 0, dRow.Item("NumberofChqsInOnePage"))
        'added on billpayment 14.10.2009
        mvarDBBackupPath = IIf(IsDBNull(dRow.Item("DBBackupPath")), "", dRow.Item("DBBackupPath"))
        ' Like the two fields just above, values from here on are written straight into the
        ' private mvar fields instead of through property assignment. Whatever the matching
        ' properties do on set is not run during this load.
        mvarCurrencyCode = IIf(IsDBNull(dRow.Item("CurrencyCode")), "", dRow.Item("CurrencyCode"))

        mvarTokenInputReqd = IIf(IsDBNull(dRow.Item("TokenInputReqd")), 0, dRow.Item("TokenInputReqd"))
        mvarBaseCCyForOthCCy = IIf(IsDBNull(dRow.Item("BaseCCyForOthCCy")), "", dRow.Item("BaseCCyForOthCCy"))
        ' BaseCCyGLAcnoForOthCCy defaults to 0 while its currency, BaseCCyForOthCCy, defaults to
        ' "". An unset pair therefore reads as an empty currency with account 0.
        mvarBaseCCyGLAcnoForOthCCy = IIf(IsDBNull(dRow.Item("BaseCCyGLAcnoForOthCCy")), 0, dRow.Item("BaseCCyGLAcnoForOthCCy"))
        mvarBSRCode = IIf(IsDBNull(dRow.Item("BSRCode")), "", dRow.Item("BSRCode"))
        mvarFIUCode = IIf(IsDBNull(dRow.Item("FIUCode")), "", dRow.Item("FIUCode"))
        mvarCurrencyWiseAutho = IIf(IsDBNull(dRow.Item("CurrencyWiseAutho")), 0, dRow.Item("CurrencyWiseAutho"))
        mvarUserDeptWiseAutho = IIf(IsDBNull(dRow.Item("UserDeptWiseAutho")), 0, dRow.Item("UserDeptWiseAutho"))
        mvarInstrDetEntByTeller = IIf(IsDBNull(dRow.Item("InstrDetEntByTeller")), 0, dRow.Item("InstrDetEntByTeller"))

        ' LastDenoTallyDate, ClosingTime and LastAuditDate are passed to GetDateFromDB as raw
        ' column values, NULL included. Null handling for these three is left to that helper
        ' rather than to an IIf guard here.
        mvarLastDenoTallyDate = GetDateFromDB(dRow.Item("LastDenoTallyDate"))

        mvarLastChqNo = IIf(IsDBNull(dRow.Item("LastChqNo")), 0, dRow.Item("LastChqNo"))

        mvarServiceBranchCode = IIf(IsDBNull(dRow.Item("ServiceBranchCode")), 0, dRow.Item("ServiceBranchCode"))
        ' ServiceBranchCode and MasCode default to 0 when NULL, so a branch with neither set reads
        ' as code 0 for both.
        mvarMasCode = IIf(IsDBNull(dRow.Item("MasCode")), 0, dRow.Item("MasCode"))

        mvarKeyNo = IIf(IsDBNull(dRow.Item("KeyNo")), 0, dRow.Item("KeyNo"))

        mvarClosingTime = GetDateFromDB(dRow.Item("ClosingTime"))

        mvarDualAuthoBrCode = IIf(IsDBNull(dRow.Item("DualAuthoBrCode")), 0, dRow.Item("DualAuthoBrCode"))

        'added on SMS 22.04.2010
        mvarSMSReqCodeList = dRow("SMSReqCodeList").ToString.Trim
        ' ToString on DBNull returns an empty string, so this pattern needs no IIf. A NULL
        ' SMSRespAddress becomes "", and a value stored as "  ABC  " becomes "ABC".
        ' SMSReqCodeList, MICRForDisp and FPDBId follow the same rule.
        mvarSMSRespAddress = dRow("SMSRespAddress").ToString.Trim

        'added on 08.05.2010
        mvarMICRForDisp = dRow("MICRForDisp").ToString.Trim
        'added on 08.05.2010

        mvarNodalBrType = IIf(IsDBNull(dRow.Item("NodalBrType")), 0, dRow.Item("NodalBrType"))
        ' NodalBrParentcode defaults to 0 when NULL, the same value an unset NodalBrType gets.
        ' Code reading it cannot distinguish a stored 0 from a missing parent.
        mvarNodalBrParentcode = IIf(IsDBNull(dRow.Item("NodalBrParentcode")), 0, dRow.Item("NodalBrParentcode"))

        'added on 23.12.2011 for capturing branch wise audit frequency
        '-------------------------------------------------------------------------
        AuditFreq = IIf(IsDBNull(dRow.Item("AuditFreq")), 0, dRow.Item("AuditFreq"))
        ' LastAuditDate comes through GetDateFromDB like the other dates, while its companion
        ' AuditFreq falls back to 0 when NULL. ListerId and MaxTransferBatchTrn below use the same
        ' 0 fallback.
        mvarLastAuditDate = GetDateFromDB(dRow.Item("LastAuditDate"))
        '-------------------------------------------------------------------------

        'added on 16.01.2012 for ID of a branch for True Local Colln
        ListerId = IIf(IsDBNull(dRow.Item("ListerId")), 0, dRow.Item("ListerId"))

        'added on 31.01.2012 for FP DBId
        FPDBId = dRow("FPDBId").ToString.Trim

        'added on 18.01.2012 as Max. Transfer Batch Trn. will vary branch wise
        MaxTransferBatchTrn = IIf(IsDBNull(dRow.Item("MaxTransferBatchTrn")), 0, dRow.Item("MaxTransferBatchTrn"))

    End Sub

#End Region

#End Region


End Class
