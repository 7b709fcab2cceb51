' Writes an audit trail of user-record edits: compares the stored user row, taken from the first
' row of rsMain, with the class's in-memory field values and adds one change-history entry through
' bChangeHistory.AddChanges for each field that differs. Every entry in a call shares one batch ID
' from GetCorrectionBatchID and the working date of LogInBranch, so the entries for a single save
' can be grouped. Descriptions carry a prefix chosen from UserTransfer, and blnRecordChanged ends
' True only if at least one entry was added. rsMain must still hold the stored values and the
' in-memory fields must already carry the edited values when this runs, because the row supplies
' the "Old" side of every entry. Most errors are wrapped and rethrown through LANVOVEXError, but
' three comparisons discard their own errors and carry on.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bUsers
	Inherits BusinessCommon
	Implements IDisposable
	
	'////////////////////////////////////////////////////////////////////
	'Purpose    : Records the changes made to this class to ChangeHistory
	'////////////////////////////////////////////////////////////////////
	Private Sub RecordChanges()
        ' Kept as Object so whatever FetchWorkingDate returns is passed unchanged as the date
        ' argument of every AddChanges call.
        Dim vTrnDate As Object
        Dim mHistBatchCode As Integer
        Dim vAlphaCode, vName, vDesignation, vIdentityNumber As String
        Dim vBranchCode, vLogOutTime, vDailyAgentCode, vUserDeptCode, vPdfInstall, vHODCode As Integer
        ' Object rather than Date so the raw column value, which may be DBNull, can be held and
        ' later replaced by an empty string for display.
        Dim vDueDate, vInActiveDate, vNewInActiveDate As Object
        Dim vChangeFrequency, vMultipleLogin, vPassingLevel, vDisabled, vIndicator As Short
        Dim vTellerGLAcno As Double
        Dim vUserType, vWebAllow, vSMSAllow, vCashierType, vAcInputAllow As Short
        Dim vSMSPin, vPrinterName As String
        ' Byte flags for these columns, compared numerically against the matching in-memory fields
        ' further down.
        Dim vBioLogin, vBalViewOnEntry, vBalViewOnAutho, vBalViewOnEnq, vReportRights, vTrnUntalledAlert As Byte
        Dim vBankingMethod, vStmtViewAlert As Short
        Dim vStopCrossCurrencyCashTrn As Short
        Dim vPreventDiscreationEntry As Short
        Dim vLoanCollectType As Short
        Dim vHRMSDepartment, vHRMSDesignation As Short
        Dim vProcesstimeCode As Short
        Dim vEmployeeID, vMobileNo, vEmailId As String
        Dim mvarTransferDescn As String
        ' Set to 0 or 1 from UserTransfer and passed in the same argument slot of most AddChanges
        ' calls. The password and passing-level entries pass their own literals in that slot
        ' instead.
        Dim mvarHistoryBrCode As Short
        ' One history object collects every entry written by this call.
        Dim CHist As New CBSProc.bChangeHistory
        Try
            ' The working date of the login branch, not the system clock, becomes the date stamped
            ' on each history entry.
            vTrnDate = FetchWorkingDate(LogInBranch)
            ' Fetched once so that all entries from this comparison share the same batch ID.
            mHistBatchCode = GetCorrectionBatchID
            ' Reset at the start so the flag reflects only this call. Each differing field sets it
            ' True, and it stays False when nothing differs.
            blnRecordChanged = False
            ' All stored values come from the first row of rsMain, so the table must hold at least
            ' one row. An empty table throws here, and the error is rethrown through LANVOVEXError.
            With rsMain
                ' IIf evaluates both branches and returns Object, and Option Strict Off lets that
                ' result be assigned to the typed local. A null text column becomes "" and a null
                ' numeric column becomes 0, so a stored null and a blank or zero in-memory value
                ' compare equal and produce no entry. For example, a null Name with mvarName = ""
                ' gives vName = "" and nothing is logged.
                vAlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
                ' BranchCode is read without a DBNull default, so the stored row must hold a
                ' value. Otherwise the Integer conversion throws and the error is rethrown through
                ' LANVOVEXError. DueDate has the same requirement at its CDate comparison.
                vBranchCode = .Rows(0)("BranchCode")
                ' Name, Designation and IdentityNumber default to "" when null so they can be
                ' compared as strings with the in-memory fields.
                vName = IIf(IsDBNull(.Rows(0)("Name")), "", .Rows(0)("Name"))
                vDesignation = IIf(IsDBNull(.Rows(0)("Designation")), "", .Rows(0)("Designation"))
                vIdentityNumber = IIf(IsDBNull(.Rows(0)("IdentityNumber")), "", .Rows(0)("IdentityNumber"))
                ' Numeric settings default to 0 when null and are converted to Short or Integer on
                ' assignment. A stored value outside the target type's range throws here.
                vChangeFrequency = IIf(IsDBNull(.Rows(0)("ChangeFrequency")), 0, .Rows(0)("ChangeFrequency"))
                vLogOutTime = IIf(IsDBNull(.Rows(0)("LogOutTime")), 0, .Rows(0)("LogOutTime"))
                ' Stored as-is without a null default. It is only turned into a Date at the
                ' comparison below.
                vDueDate = .Rows(0)("DueDate")
                vMultipleLogin = IIf(IsDBNull(.Rows(0)("MultipleLogin")), 0, .Rows(0)("MultipleLogin"))
                vPassingLevel = IIf(IsDBNull(.Rows(0)("PassingLevel")), 0, .Rows(0)("PassingLevel"))
                vDisabled = IIf(IsDBNull(.Rows(0)("Disabled")), 0, .Rows(0)("Disabled"))
                ' Held as Double and compared exactly against mvarTellerGLAcno.
                vTellerGLAcno = IIf(IsDBNull(.Rows(0)("TellerGLAcno")), 0, .Rows(0)("TellerGLAcno"))
                vIndicator = IIf(IsDBNull(.Rows(0)("Indicator")), 0, .Rows(0)("Indicator"))
                vUserType = IIf(IsDBNull(.Rows(0)("UserType")), 0, .Rows(0)("UserType"))
                vWebAllow = IIf(IsDBNull(.Rows(0)("WebAllow")), 0, .Rows(0)("WebAllow"))
                vSMSAllow = IIf(IsDBNull(.Rows(0)("SMSAllow")), 0, .Rows(0)("SMSAllow"))
                ' The 0 default is converted to the string "0" on assignment, because the variable
                ' is a String.
                vSMSPin = IIf(IsDBNull(.Rows(0)("SMSPin")), 0, .Rows(0)("SMSPin"))
                vDailyAgentCode = IIf(IsDBNull(.Rows(0)("DailyAgentCode")), 0, .Rows(0)("DailyAgentCode"))
                vPrinterName = IIf(IsDBNull(.Rows(0)("PrinterName")), "", .Rows(0)("PrinterName"))
                vCashierType = IIf(IsDBNull(.Rows(0)("CashierType")), 0, .Rows(0)("CashierType"))
                vBioLogin = IIf(IsDBNull(.Rows(0)("BioLogin")), 0, .Rows(0)("BioLogin"))
                vUserDeptCode = IIf(IsDBNull(.Rows(0)("UserDeptCode")), 0, .Rows(0)("UserDeptCode"))
                vPdfInstall = IIf(IsDBNull(.Rows(0)("PdfInstall")), 0, .Rows(0)("PdfInstall"))
                vAcInputAllow = IIf(IsDBNull(.Rows(0)("AcInputAllow")), 0, .Rows(0)("AcInputAllow"))
                vBalViewOnEntry = IIf(IsDBNull(.Rows(0)("BalViewOnEntry")), 0, .Rows(0)("BalViewOnEntry"))
                vBalViewOnAutho = IIf(IsDBNull(.Rows(0)("BalViewOnAutho")), 0, .Rows(0)("BalViewOnAutho"))
                vBalViewOnEnq = IIf(IsDBNull(.Rows(0)("BalViewOnEnq")), 0, .Rows(0)("BalViewOnEnq"))
                vReportRights = IIf(IsDBNull(.Rows(0)("ReportRights")), 0, .Rows(0)("ReportRights"))
                vHODCode = IIf(IsDBNull(.Rows(0)("HODCode")), 0, .Rows(0)("HODCode"))
                ' Left raw here. It is normalised to a comparable Date further down, before the
                ' InActiveDate comparison.
                vInActiveDate = .Rows(0)("InActiveDate")
                vBankingMethod = IIf(IsDBNull(.Rows(0)("BankingMethod")), 0, .Rows(0)("BankingMethod"))
                vStmtViewAlert = IIf(IsDBNull(.Rows(0)("StmtViewAlert")), 0, .Rows(0)("StmtViewAlert"))
                vTrnUntalledAlert = IIf(IsDBNull(.Rows(0)("TrnUntalledAlert")), 0, .Rows(0)("TrnUntalledAlert"))
                vStopCrossCurrencyCashTrn = IIf(IsDBNull(.Rows(0)("StopCrossCurrencyCashTrn")), 0, .Rows(0)("StopCrossCurrencyCashTrn"))
                vPreventDiscreationEntry = IIf(IsDBNull(.Rows(0)("PreventDiscreationEntry")), 0, .Rows(0)("PreventDiscreationEntry"))
                vLoanCollectType = IIf(IsDBNull(.Rows(0)("LoanCollectType")), 0, .Rows(0)("LoanCollectType"))
                vProcesstimeCode = IIf(IsDBNull(.Rows(0)("ProcesstimeCode")), 0, .Rows(0)("ProcesstimeCode"))
                vHRMSDesignation = IIf(IsDBNull(.Rows(0)("HRMSDesignation")), 0, .Rows(0)("HRMSDesignation"))
                vHRMSDepartment = IIf(IsDBNull(.Rows(0)("HRMSDepartment")), 0, .Rows(0)("HRMSDepartment"))
                ' Picks the text prefixed to most descriptions. A UserTransfer value other than 0
                ' to 3 leaves mvarTransferDescn as Nothing, and VB's & treats Nothing as an empty
                ' string, so those descriptions start directly with "Old …"/"New …". With
                ' UserTransfer = 2 a name entry reads "Users Transfer Old Name: …".
                If UserTransfer = 0 Then
                    mvarTransferDescn = "Users "
                ElseIf UserTransfer = 1 Then
                    mvarTransferDescn = "Users Accept To Branch "
                ElseIf UserTransfer = 2 Then
                    mvarTransferDescn = "Users Transfer "
                ElseIf UserTransfer = 3 Then
                    mvarTransferDescn = "Users Sent To Branch "
                End If
                ' Collapses the transfer mode to a flag: 0 gives 0 and 1, 2 or 3 gives 1. Any
                ' negative value also gives 0.
                mvarHistoryBrCode = IIf(UserTransfer > 0, 1, 0)
                ' EmployeeId, MobileNumber and EmailId default to "" when null, matching how the
                ' other text fields are read.
                vEmployeeID = IIf(IsDBNull(.Rows(0)("EmployeeId")), "", .Rows(0)("EmployeeId"))
                vMobileNo = IIf(IsDBNull(.Rows(0)("MobileNumber")), "", .Rows(0)("MobileNumber"))
                vEmailId = IIf(IsDBNull(.Rows(0)("EmailId")), "", .Rows(0)("EmailId"))
                ' Every AddChanges call below uses the same layout: branch, batch ID, table
                ' "Users", column name, old value, old description, new value, new description,
                ' then mvarCode and the remaining fixed arguments. Only the column, the four value
                ' and description arguments, and occasionally the flag arguments vary.
                If vAlphaCode <> mvarAlphaCode Then
                    ' The first argument is the in-memory mvarBranchCode, so each entry is filed
                    ' under the branch being saved rather than the stored one.
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "AlphaCode", vAlphaCode, mvarTransferDescn & "Old Alpha Code: " & vAlphaCode, mvarAlphaCode, mvarTransferDescn & "New Alpha Code: " & mvarAlphaCode, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Integer comparison. When a user moves branch, this entry records the stored
                ' branch as old and mvarBranchCode as new, and the same mvarBranchCode is also
                ' passed as the entry's branch argument.
                If vBranchCode <> mvarBranchCode Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "BranchCode", vBranchCode, mvarTransferDescn & "Old Branch Code: " & vBranchCode, mvarBranchCode, mvarTransferDescn & "New Branch Code: " & mvarBranchCode, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Logs a reset only when the stored password is non-empty and the in-memory one is
                ' blank. DBNull.ToString gives "", so a null stored password never triggers it,
                ' and appending "" lets a Nothing mvarPassword be trimmed without throwing. Both
                ' values are masked, no transfer prefix is used, and 1 is passed in the flag slot
                ' whatever UserTransfer is. Changing one non-blank password to another produces no
                ' entry here.
                If rsMain.Rows(0)("Password").ToString <> "" And (mvarPassword & "").Trim = "" Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "Password", "*****", "User Pwd Reset: *****", "", "User Pwd Reset", mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, 1, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Plain string comparison of the defaulted stored name with the in-memory name.
                If vName <> mvarName Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "Name", vName, mvarTransferDescn & "Old Name: " & vName, mvarName, mvarTransferDescn & "New Name: " & mvarName, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vDesignation <> mvarDesignation Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "Designation", vDesignation, mvarTransferDescn & "Old Designation: " & vDesignation, mvarDesignation, mvarTransferDescn & "New Designation: " & mvarDesignation, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vIdentityNumber <> mvarIdentityNumber Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "IdentityNumber", vIdentityNumber, mvarTransferDescn & "Old IdentityNumber: " & vIdentityNumber, mvarIdentityNumber, mvarTransferDescn & "New IdentityNumber: " & mvarIdentityNumber, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' The description labels the value as days, for example "Old
                ' ChangeFrequency(days): 30".
                If vChangeFrequency <> mvarChangeFrequency Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "ChangeFrequency", vChangeFrequency, mvarTransferDescn & "Old ChangeFrequency(days): " & vChangeFrequency, mvarChangeFrequency, mvarTransferDescn & "New ChangeFrequency(days): " & mvarChangeFrequency, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Integer comparison. Both values are logged as raw numbers without any
                ' formatting.
                If vLogOutTime <> mvarLogOutTime Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "LogOutTime", vLogOutTime, mvarTransferDescn & "Old LogOutTime: " & vLogOutTime, mvarLogOutTime, mvarTransferDescn & "New LogOutTime: " & mvarLogOutTime, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Both sides are converted with CDate, so the same moment held as different types,
                ' such as a string and a Date, is not logged. A difference only in the time of day
                ' is logged. A null or non-date mvarDueDate makes CDate throw, just as a null
                ' stored DueDate does.
                If CDate(vDueDate) <> CDate(mvarDueDate) Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "DueDate", vDueDate, mvarTransferDescn & "Old Due Date: " & vDueDate, mvarDueDate, mvarTransferDescn & "New Due Date: " & mvarDueDate, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Each side's description adds "-NO" for 0 and "-YES" for any other value, so a
                ' change from 0 to 1 logs "Old Multiple Login: 0-NO" and "New Multiple Login:
                ' 1-YES".
                If vMultipleLogin <> mvarMultipleLogin Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "MultipleLogin", vMultipleLogin, mvarTransferDescn & "Old Multiple Login: " & vMultipleLogin & "-" & IIf(vMultipleLogin = 0, "NO", "YES"), mvarMultipleLogin, mvarTransferDescn & "New Multiple Login: " & mvarMultipleLogin & "-" & IIf(mvarMultipleLogin = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Labels for both levels come from dPassingLevel.GetDescription. Unlike the other
                ' entries, this call passes 0 in the two argument slots that elsewhere receive
                ' mvarHistoryBrCode and mvarNode.
                If vPassingLevel <> mvarPassingLevel Then
                    Dim pl As New dPassingLevel()
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "PassingLevel", vPassingLevel, mvarTransferDescn & "Old Passing Level: " & vPassingLevel & "-" & pl.GetDescription(vPassingLevel), mvarPassingLevel, mvarTransferDescn & "New Passing Level: " & mvarPassingLevel & "-" & pl.GetDescription(mvarPassingLevel), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, 0, 0, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                    ' The helper is created only when the level differs and is released right
                    ' after the entry is written.
                    pl = Nothing
                End If
                ' Same "-NO"/"-YES" labelling as MultipleLogin, with 0 meaning NO.
                If vDisabled <> mvarDisabled Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "Disabled", vDisabled, mvarTransferDescn & "Old Disabled: " & vDisabled & "-" & IIf(vDisabled = 0, "NO", "YES"), mvarDisabled, mvarTransferDescn & "New Disabled: " & mvarDisabled & "-" & IIf(mvarDisabled = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Exact Double comparison. The account number is logged as its default string
                ' form.
                If vTellerGLAcno <> mvarTellerGLAcno Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "TellerGLAcno", vTellerGLAcno, mvarTransferDescn & "Old Teller GL Acno: " & vTellerGLAcno, mvarTellerGLAcno, mvarTransferDescn & "New Teller GL Acno: " & mvarTellerGLAcno, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' The label is "UnMark" only for an indicator of 9. Every other value, including
                ' 0, is labelled "Mark".
                If vIndicator <> mvarIndicator Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "IndiCator", vIndicator, mvarTransferDescn & "Old Indicator: " & vIndicator & "-" & IIf(vIndicator = 9, "UnMark", "Mark"), mvarIndicator, mvarTransferDescn & "New Indicator: " & mvarIndicator & "-" & IIf(mvarIndicator = 9, "UnMark", "Mark"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' mVarEmployeeID, mVarMobileNo and mVarEmaiId are compared as strings against the
                ' defaulted stored values.
                If vEmployeeID <> mVarEmployeeID Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "EmployeeId", vEmployeeID, mvarTransferDescn & "Old Employee ID: " & vEmployeeID, mVarEmployeeID, mvarTransferDescn & "New Employee ID : " & mVarEmployeeID, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vMobileNo <> mVarMobileNo Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "MobileNumber", vMobileNo, mvarTransferDescn & "Old Mobile No : " & vMobileNo, mVarMobileNo, mvarTransferDescn & "New Mobile No : " & mVarMobileNo, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vEmailId <> mVarEmaiId Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "EmailId", vEmailId, mvarTransferDescn & "Old Email ID: " & vEmailId, mVarEmaiId, mvarTransferDescn & "New Email ID : " & mVarEmaiId, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' The old label comes from literal codes 0 to 4, while the new label comes from
                ' EnumClass.FIUserType members. Any code matching neither leaves its label empty,
                ' so the description ends at the hyphen, for example "Old UserType: 7-".
                If vUserType <> mvarUserType Then
                    Dim mVarOldUserType As String = ""
                    Dim mVarNewUserType As String = ""
                    Select Case vUserType
                        Case 0
                            mVarOldUserType = "Normal User"
                        Case 1
                            mVarOldUserType = "Bank User"
                        Case 2
                            mVarOldUserType = "Franchised User"
                        Case 3
                            mVarOldUserType = "Daily Deposit Agent"
                        Case 4
                            mVarOldUserType = "HR Admin User"
                        Case Else
                            mVarOldUserType = ""
                    End Select
                    ' The new value is matched against the enum members rather than literals. If
                    ' the two mappings disagree, old and new labels could differ for the same
                    ' number.
                    Select Case mvarUserType
                        Case EnumClass.FIUserType.iNormalUser
                            mVarNewUserType = "Normal User"
                        Case EnumClass.FIUserType.iBankUser
                            mVarNewUserType = "Bank User"
                        Case EnumClass.FIUserType.iFranchisedUser
                            mVarNewUserType = "Franchised User"
                        Case EnumClass.FIUserType.iDailyDepositAgent
                            mVarNewUserType = "Daily Deposit Agent"
                        Case EnumClass.FIUserType.iHRAdminUser
                            mVarNewUserType = "HR Admin User"
                        Case Else
                            mVarNewUserType = ""
                    End Select

                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "UserType", vUserType, mvarTransferDescn & "Old UserType: " & vUserType & "-" & mVarOldUserType, mvarUserType, mvarTransferDescn & "New UserType : " & mvarUserType & "-" & mVarNewUserType, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' WebAllow and SMSAllow use the 0 = NO, non-zero = YES labelling.
                If vWebAllow <> mvarWebAllow Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "WebAllow", vWebAllow, mvarTransferDescn & "Old Web Allow: " & vWebAllow & "-" & IIf(vWebAllow = 0, "NO", "YES"), mvarWebAllow, mvarTransferDescn & "New Web Allow : " & mvarWebAllow & "-" & IIf(mvarWebAllow = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vSMSAllow <> mvarSMSAllow Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "SMSAllow", vSMSAllow, mvarTransferDescn & "Old SMS Allow: " & vSMSAllow & "-" & IIf(vSMSAllow = 0, "NO", "YES"), mvarSMSAllow, mvarTransferDescn & "New SMS Allow : " & mvarSMSAllow & "-" & IIf(mvarSMSAllow = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Agent and printer changes are logged as raw values without labels.
                If vDailyAgentCode <> mvarDailyAgentCode Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "DailyAgentCode", vDailyAgentCode, mvarTransferDescn & "Old DailyAgentCode: " & vDailyAgentCode, mvarDailyAgentCode, mvarTransferDescn & "New DailyAgentCode : " & mvarDailyAgentCode, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vPrinterName <> mvarPrinterName Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "PrinterName", vPrinterName, mvarTransferDescn & "Old PrinterName: " & vPrinterName, mvarPrinterName, mvarTransferDescn & "New PrinterName : " & mvarPrinterName, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Cashier types 1 to 6 have labels. 0 or any other code gets an empty label, so a
                ' change from 0 to 5 logs "Old CashierType: 0-" and "New CashierType : 5-Teller
                ' System".
                If vCashierType <> mvarCashierType Then
                    Dim mVarOldCashierType As String = ""
                    Dim mVarNewCashierType As String = ""
                    Select Case vCashierType
                        Case 1
                            mVarOldCashierType = "Head Cashier"
                        Case 2
                            mVarOldCashierType = "Receving"
                        Case 3
                            mVarOldCashierType = "Paying"
                        Case 4
                            mVarOldCashierType = "Receiving And Paying"
                        Case 5
                            mVarOldCashierType = "Teller System"
                        Case 6
                            mVarOldCashierType = "Rec/Pay And Teller"
                        Case Else
                            mVarOldCashierType = ""
                    End Select
                    Select Case mvarCashierType
                        Case 1
                            mVarNewCashierType = "Head Cashier"
                        Case 2
                            mVarNewCashierType = "Receving"
                        Case 3
                            mVarNewCashierType = "Paying"
                        Case 4
                            mVarNewCashierType = "Receiving And Paying"
                        Case 5
                            mVarNewCashierType = "Teller System"
                        Case 6
                            mVarNewCashierType = "Rec/Pay And Teller"
                        Case Else
                            mVarNewCashierType = ""
                    End Select
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "CashierType", vCashierType, mvarTransferDescn & "Old CashierType: " & vCashierType & "-" & mVarOldCashierType, mvarCashierType, mvarTransferDescn & "New CashierType : " & mvarCashierType & "-" & mVarNewCashierType, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' BioLogin through BalViewOnEnq below are single flags logged with the NO/YES
                ' suffix, where 0 means NO.
                If vBioLogin <> mvarBioLogin Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "BioLogin", vBioLogin, mvarTransferDescn & "Old BioLogin: " & vBioLogin & "-" & IIf(vBioLogin = 0, "NO", "YES"), mvarBioLogin, mvarTransferDescn & "New BioLogin : " & mvarBioLogin & "-" & IIf(mvarBioLogin = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' The department code is logged as a plain number without a label.
                If vUserDeptCode <> mvarUserDeptCode Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "UserDeptCode", vUserDeptCode, mvarTransferDescn & "Old UserDeptCode: " & vUserDeptCode, mvarUserDeptCode, mvarTransferDescn & "New UserDeptCode : " & mvarUserDeptCode, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vPdfInstall <> mvarPdfInstall Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "PdfInstall", vPdfInstall, mvarTransferDescn & "Old PdfInstall: " & vPdfInstall & "-" & IIf(vPdfInstall = 0, "NO", "YES"), mvarPdfInstall, mvarTransferDescn & "New PdfInstall : " & mvarPdfInstall & "-" & IIf(mvarPdfInstall = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vAcInputAllow <> mvarAcInputAllow Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "AcInputAllow", vAcInputAllow, mvarTransferDescn & "Old AcInputAllow: " & vAcInputAllow & "-" & IIf(vAcInputAllow = 0, "NO", "YES"), mvarAcInputAllow, mvarTransferDescn & "New AcInputAllow : " & mvarAcInputAllow & "-" & IIf(mvarAcInputAllow = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vBalViewOnEntry <> mvarBalViewOnEntry Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "BalViewOnEntry", vBalViewOnEntry, mvarTransferDescn & "Old BalViewOnEntry: " & vBalViewOnEntry & "-" & IIf(vBalViewOnEntry = 0, "NO", "YES"), mvarBalViewOnEntry, mvarTransferDescn & "New BalViewOnEntry : " & mvarBalViewOnEntry & "-" & IIf(mvarBalViewOnEntry = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vBalViewOnAutho <> mvarBalViewOnAutho Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "BalViewOnAutho", vBalViewOnAutho, mvarTransferDescn & "Old BalViewOnAutho: " & vBalViewOnAutho & "-" & IIf(vBalViewOnAutho = 0, "NO", "YES"), mvarBalViewOnAutho, mvarTransferDescn & "New BalViewOnAutho : " & mvarBalViewOnAutho & "-" & IIf(mvarBalViewOnAutho = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vBalViewOnEnq <> mvarBalViewOnEnq Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "BalViewOnEnq", vBalViewOnEnq, mvarTransferDescn & "Old BalViewOnEnq: " & vBalViewOnEnq & "-" & IIf(vBalViewOnEnq = 0, "NO", "YES"), mvarBalViewOnEnq, mvarTransferDescn & "New BalViewOnEnq : " & mvarBalViewOnEnq & "-" & IIf(mvarBalViewOnEnq = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Only codes 0 to 2 have labels. There is no Case Else, so any other code keeps
                ' the initial "" and the description ends at the hyphen.
                If vReportRights <> mvarReportRights Then
                    Dim mVarOldmVarReportRights As String = ""
                    Dim mVarNewmvarReportRights As String = ""
                    Select Case vReportRights
                        Case 0
                            mVarOldmVarReportRights = "View/Print/Export"
                        Case 1
                            mVarOldmVarReportRights = "View/Print"
                        Case 2
                            mVarOldmVarReportRights = "Only View"
                    End Select
                    Select Case mvarReportRights
                        Case 0
                            mVarNewmvarReportRights = "View/Print/Export"
                        Case 1
                            mVarNewmvarReportRights = "View/Print"
                        Case 2
                            mVarNewmvarReportRights = "Only View"
                    End Select
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "ReportRights", vReportRights, mvarTransferDescn & "Old ReportRights: " & vReportRights & "-" & mVarOldmVarReportRights, mvarReportRights, mvarTransferDescn & "New ReportRights : " & mvarReportRights & "-" & mVarNewmvarReportRights, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' The HOD code is compared and logged as a plain Integer.
                If vHODCode <> mvarHODCode Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "HODCode", vHODCode, mvarTransferDescn & "Old HODCode: " & vHODCode, mvarHODCode, mvarTransferDescn & "New HODCode : " & mvarHODCode, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Anything in mvarInActiveDate that IsDate rejects, such as DBNull or an empty
                ' value, becomes CDate(Nothing), the default Date value. Both sides then always
                ' hold a Date and can be compared.
                If IsDate(mvarInActiveDate) = False Then
                    vNewInActiveDate = CDate(Nothing)
                Else
                    vNewInActiveDate = mvarInActiveDate
                End If
                ' The stored value gets the same normalisation, so a null on both sides compares
                ' equal and produces no entry.
                If IsDate(vInActiveDate) = False Then
                    vInActiveDate = CDate(Nothing)
                End If
                ' An entry is logged when exactly one side is empty or the two dates differ. For
                ' example, a null stored date and a real new date compare the default Date against
                ' that date, which differ, so the entry is logged.
                If CDate(vInActiveDate) <> CDate(vNewInActiveDate) Then
                    ' Before logging, a side equal to the default Date, or reported by IsDateNull,
                    ' becomes "", so the history shows a blank rather than the placeholder date.
                    If IsDateNull(vInActiveDate) = True OrElse vInActiveDate = CDate(Nothing) Then
                        vInActiveDate = ""
                    End If
                    If IsDateNull(vNewInActiveDate) = True OrElse vNewInActiveDate = CDate(Nothing) Then
                        vNewInActiveDate = ""
                    End If
                    ' The old and new values passed here are the display forms: either a Date or
                    ' the empty string produced just above.
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "InActiveDate", vInActiveDate, mvarTransferDescn & "Old InActiveDate: " & vInActiveDate, vNewInActiveDate, mvarTransferDescn & "New InActiveDate : " & vNewInActiveDate, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Codes 0 to 2 are labelled. Other codes keep "" because there is no Case Else.
                If vBankingMethod <> mvarBankingMethod Then
                    Dim mVarOldvarBankingMethod As String = ""
                    Dim mVarNewvarBankingMethod As String = ""
                    Select Case vBankingMethod
                        Case 0
                            mVarOldvarBankingMethod = "Conventional Banking"
                        Case 1
                            mVarOldvarBankingMethod = "Islamic Banking"
                        Case 2
                            mVarOldvarBankingMethod = "Both"
                    End Select
                    Select Case mvarBankingMethod
                        Case 0
                            mVarNewvarBankingMethod = "Conventional Banking"
                        Case 1
                            mVarNewvarBankingMethod = "Islamic Banking"
                        Case 2
                            mVarNewvarBankingMethod = "Both"
                    End Select
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "BankingMethod", vBankingMethod, mvarTransferDescn & "Old BankingMethod: " & vBankingMethod & "-" & mVarOldvarBankingMethod, mvarBankingMethod, mvarTransferDescn & "New BankingMethod : " & mvarBankingMethod & "-" & mVarNewvarBankingMethod, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' StmtViewAlert, TrnUntalledAlert, StopCrossCurrencyCashTrn and
                ' PreventDiscreationEntry each use the 0 = NO, non-zero = YES suffix.
                If vStmtViewAlert <> mvarStmtViewAlert Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "StmtViewAlert", vStmtViewAlert, mvarTransferDescn & "Old StmtViewAlert: " & vStmtViewAlert & "-" & IIf(vStmtViewAlert = 0, "NO", "YES"), mvarStmtViewAlert, mvarTransferDescn & "New StmtViewAlert : " & mvarStmtViewAlert & "-" & IIf(mvarStmtViewAlert = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vTrnUntalledAlert <> mvarTrnUntalledAlert Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "TrnUntalledAlert", vTrnUntalledAlert, mvarTransferDescn & "Old TrnUntalledAlert: " & vTrnUntalledAlert & "-" & IIf(vTrnUntalledAlert = 0, "NO", "YES"), mvarTrnUntalledAlert, mvarTransferDescn & "New TrnUntalledAlert : " & mvarTrnUntalledAlert & "-" & IIf(mvarTrnUntalledAlert = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vStopCrossCurrencyCashTrn <> mvarStopCrossCurrencyCashTrn Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "StopCrossCurrencyCashTrn", vStopCrossCurrencyCashTrn, mvarTransferDescn & "Old StopCrossCurrencyCashTrn: " & vStopCrossCurrencyCashTrn & "-" & IIf(vStopCrossCurrencyCashTrn = 0, "NO", "YES"), mvarStopCrossCurrencyCashTrn, mvarTransferDescn & "New StopCrossCurrencyCashTrn : " & mvarStopCrossCurrencyCashTrn & "-" & IIf(mvarStopCrossCurrencyCashTrn = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                If vPreventDiscreationEntry <> mvarPreventDiscreationEntry Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "PreventDiscreationEntry", vPreventDiscreationEntry, mvarTransferDescn & "Old PreventDiscreationEntry: " & vPreventDiscreationEntry & "-" & IIf(vPreventDiscreationEntry = 0, "NO", "YES"), mvarPreventDiscreationEntry, mvarTransferDescn & "New PreventDiscreationEntry : " & mvarPreventDiscreationEntry & "-" & IIf(mvarPreventDiscreationEntry = 0, "NO", "YES"), mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Codes 1 to 4 are labelled. 0, the null default, has no Case and logs with an
                ' empty label, for example "Old LoanCollectType: 0-".
                If vLoanCollectType <> mvarLoanCollectType Then
                    Dim mvarOldLoanCollectType As String = ""
                    Dim mvarNewLoanCollectType As String = ""
                    Select Case vLoanCollectType
                        Case 1
                            mvarOldLoanCollectType = "Caller"
                        Case 2
                            mvarOldLoanCollectType = "Field Officer"
                        Case 3
                            mvarOldLoanCollectType = "Collector"
                        Case 4
                            mvarOldLoanCollectType = "Supervisor"
                    End Select
                    Select Case mvarLoanCollectType
                        Case 1
                            mvarNewLoanCollectType = "Caller"
                        Case 2
                            mvarNewLoanCollectType = "Field Officer"
                        Case 3
                            mvarNewLoanCollectType = "Collector"
                        Case 4
                            mvarNewLoanCollectType = "Supervisor"
                    End Select
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "LoanCollectType", vLoanCollectType, mvarTransferDescn & "Old LoanCollectType: " & vLoanCollectType & "-" & mvarOldLoanCollectType, mvarLoanCollectType, mvarTransferDescn & "New LoanCollectType : " & mvarLoanCollectType & "-" & mvarNewLoanCollectType, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Each of these three comparisons has its own Try with an empty Catch. Any
                ' exception inside, including one from AddChanges, is discarded, blnRecordChanged
                ' is left as it was, and execution continues with the next field. Their
                ' descriptions also omit the transfer prefix.
                Try
                    If vProcesstimeCode <> mvarProcesstimeCode Then
                        CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "ProcesstimeCode", vProcesstimeCode, "Old ProcesstimeCode: " & vProcesstimeCode, mvarProcesstimeCode, "New ProcesstimeCode : " & mvarProcesstimeCode, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                        blnRecordChanged = True
                    End If
                Catch ex As Exception
                End Try
                ' Same pattern for HRMSDesignation. Its stored value was read earlier, so only the
                ' comparison and logging are guarded.
                Try
                    If vHRMSDesignation <> mvarHRMSDesignation Then
                        CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "HRMSDesignation", vHRMSDesignation, "Old HRMSDesignation: " & vHRMSDesignation, mvarHRMSDesignation, "New HRMSDesignation : " & mvarHRMSDesignation, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                        blnRecordChanged = True
                    End If
                Catch ex As Exception
                End Try
                ' Same pattern for HRMSDepartment, the last of the three guarded comparisons.
                Try
                    If vHRMSDepartment <> mvarHRMSDepartment Then
                        CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "HRMSDepartment", vHRMSDepartment, "Old HRMSDepartment: " & vHRMSDepartment, mvarHRMSDepartment, "New HRMSDepartment : " & mvarHRMSDepartment, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                        blnRecordChanged = True
                    End If
                Catch ex As Exception
                End Try
                ' Read straight from the row through GetShortValue rather than in the upfront
                ' block, and outside any inner Try. A failure here, including a missing column,
                ' goes to the outer handler. The comparison uses mvarIsCustRelationManager, but
                ' the new value and its description come from the IsCustRelationManager member. No
                ' transfer prefix is added.
                If GetShortValue(rsMain.Rows(0)("IsCustRelationManager")) <> mvarIsCustRelationManager Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "IsCustRelationManager", GetShortValue(rsMain.Rows(0)("IsCustRelationManager")), "Old IsCustRelationManager: " & GetShortValue(rsMain.Rows(0)("IsCustRelationManager")), IsCustRelationManager, "New IsCustRelationManager : " & IsCustRelationManager, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If
                ' Same pattern for AlertOnLogin: compared against mvarAlertOnLogin and logged with
                ' the AlertOnLogin member as the new value.
                If GetShortValue(rsMain.Rows(0)("AlertOnLogin")) <> mvarAlertOnLogin Then
                    CHist.AddChanges(mvarBranchCode, mHistBatchCode, "Users", "AlertOnLogin", GetShortValue(rsMain.Rows(0)("AlertOnLogin")), "Old AlertOnLogin: " & GetShortValue(rsMain.Rows(0)("AlertOnLogin")), AlertOnLogin, "New AlertOnLogin : " & AlertOnLogin, mvarCode, 0, vTrnDate, mvarCorrectionOpr, 0, mvarHistoryBrCode, mvarNode, DBNull.Value, mvarCode, 0, Nothing, Nothing)
                    blnRecordChanged = True
                End If

            End With
        Catch ex As Exception
            ' Every error not caught by the three inner blocks is wrapped with the method name and
            ' g_modName and rethrown. Because fields are handled one at a time, blnRecordChanged
            ' may already be True and some entries already added when the failure occurs.
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

End Class
