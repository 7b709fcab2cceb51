' Writes an audit trail for an edited bank guarantee by comparing the stored record with the
' values the object now holds. RecordChanges reads the first row of rsMain as the old state and
' compares it field by field with the class's properties. Each difference becomes one
' bChangeHistory entry, and every entry from one call shares a single batch number and the branch
' working date. rsMain must therefore still hold the pre-edit row when the method runs, because
' once it is refreshed no differences can be found.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Partial Public Class bGuaranteeIssue
    Inherits BusinessCommon


    ''' <summary>
    ''' Compares each tracked column of the stored row with the matching property and calls
    ''' AddChanges for every mismatch. Each call passes both the raw old and new values and readable
    ''' "Old/New" descriptions.
    ''' </summary>
    Private Sub RecordChanges()
        Try

            Dim LastRow As DataRow
            ' Only row 0 is compared. On an empty table this indexing raises an error, which the
            ' Catch below wraps and rethrows.
            LastRow = rsMain.Rows(0)

            If IsNothing(LastRow) Then
                Exit Sub
            End If

            ' objCh receives every change entry. objRunNos is used only to draw the batch number.
            Dim objCh As New bChangeHistory
            Dim objRunNos As New bRunningNumbers
            ' The batch number is drawn once, before any comparison, so all entries from this call
            ' share one TID. A number is drawn even when no field turns out to differ.
            Dim TID As Integer = objRunNos.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            ' Each entry is stamped with the branch's working date from FetchWorkingDate, not the
            ' machine clock.
            Dim newdate As Object = FetchWorkingDate(BranchCode)


            ' Appending "" turns a DBNull column into an empty string, and Val of that is 0, so a
            ' null stored amount counts as zero. For example, a stored NULL and an Amount of 0
            ' write nothing, while a stored NULL and an Amount of 5000 write old 0 and new 5000.
            If Val(LastRow("Amount") & "") <> Amount Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Amount", Val(LastRow("Amount") & ""), "Old Amount: " & Val(LastRow("Amount") & ""), Amount, "New Amount: " & Amount, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' DBNull.ToString gives an empty string, so a null stored text and an empty property
            ' compare equal and produce no entry.
            If LastRow("Favouring").ToString <> Favouring Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Favouring", LastRow("Favouring").ToString, "Old Favouring: " & LastRow("Favouring").ToString, Favouring, "New Favouring: " & Favouring, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("Address").ToString <> Address Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Address", LastRow("Address").ToString, "Old Address: " & LastRow("Address").ToString, Address, "New Address: " & Address, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("Details").ToString <> Details Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Details", LastRow("Details").ToString, "Old Details: " & LastRow("Details").ToString, Details, "New Details: " & Details, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' SigningAuthority is compared as a number. The raw ids go into the value arguments,
            ' while the description arguments show the user names that gUserName returns for those
            ' ids.
            If Val(LastRow("SigningAuthority") & "") <> SigningAuthority Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "SigningAuthority", Val(LastRow("SigningAuthority") & ""), "Old Signing Authority: " & gUserName(Val(LastRow("SigningAuthority") & ""), False), SigningAuthority, "New Signing Authority: " & gUserName(SigningAuthority, False), AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("VoucherType").ToString <> VoucherType Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "VoucherType", LastRow("VoucherType").ToString, "Old Voucher Type: " & LastRow("VoucherType").ToString, VoucherType, "New Voucher Type: " & VoucherType, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("RefNo").ToString <> RefNo Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "RefNo", LastRow("RefNo").ToString, "Old Ref No: " & LastRow("RefNo").ToString, RefNo, "New Ref No: " & RefNo, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' Months and days of the guarantee period are compared separately. Changing 3 months 0
            ' days to 2 months 30 days therefore writes two entries, one for GrntPeriodMM and one
            ' for GrntPeriodDD.
            If Val(LastRow("GrntPeriodMM") & "") <> GrntPeriodMM Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "GrntPeriodMM", Val(LastRow("GrntPeriodMM") & ""), "Old Guarantee Period (Months): " & Val(LastRow("GrntPeriodMM") & ""), GrntPeriodMM, "New Guarantee Period (Months): " & GrntPeriodMM, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If Val(LastRow("GrntPeriodDD") & "") <> GrntPeriodDD Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "GrntPeriodDD", Val(LastRow("GrntPeriodDD") & ""), "Old Guarantee Period (Days): " & Val(LastRow("GrntPeriodDD") & ""), GrntPeriodDD, "New Guarantee Period (Days): " & GrntPeriodDD, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' There are three cases. When both dates exist, an entry is written only if they
            ' differ. When only the new date exists, the old side is blank. When only the old date
            ' exists, the new side is blank. When both are missing, nothing is written. CDate
            ' comparison includes the time part, so the same day at a different time still counts
            ' as a change.
            If Not IsDateNull(LastRow("EffectiveDate")) AndAlso Not IsDateNull(EffectiveDate) Then
                If CDate(LastRow("EffectiveDate")) <> CDate(EffectiveDate) Then objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "EffectiveDate", CStr(LastRow("EffectiveDate")), "Old Effective Date: " & LastRow("EffectiveDate"), CStr(EffectiveDate), "New Effective Date: " & EffectiveDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(EffectiveDate) Then
                ' In this branch the stored date is missing and a new date has been set, so the
                ' old value goes in as an empty string.
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "EffectiveDate", "", "Old Effective Date: ", CStr(EffectiveDate), "New Effective Date: " & EffectiveDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(LastRow("EffectiveDate")) Then
                ' In this branch the date has been cleared, so the new value goes in empty and the
                ' old value appears only in the description text.
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "EffectiveDate", "", "Old Effective Date: " & LastRow("EffectiveDate"), "", "New Effective Date: ", AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If

            ' Same three-way handling as the effective date. The branch is chosen by whether the
            ' old and new dates are missing, and an entry is written only when the values differ.
            If Not IsDateNull(LastRow("ExpiryDate")) AndAlso Not IsDateNull(ExpiryDate) Then
                If CDate(LastRow("ExpiryDate")) <> CDate(ExpiryDate) Then objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ExpiryDate", CStr(LastRow("ExpiryDate")), "Old Expiry Date: " & LastRow("ExpiryDate"), CStr(ExpiryDate), "New Expiry Date: " & ExpiryDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(ExpiryDate) Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ExpiryDate", "", "Old Expiry Date: ", CStr(ExpiryDate), "New Expiry Date: " & ExpiryDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(LastRow("ExpiryDate")) Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ExpiryDate", "", "Old Expiry Date: " & LastRow("ExpiryDate"), "", "New Expiry Date: ", AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If

            ' The claim period is split into months and days like the guarantee period, and Val
            ' maps a null stored part to 0 before the comparison.
            If Val(LastRow("ClaimPeriodMM") & "") <> ClaimPeriodMM Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ClaimPeriodMM", Val(LastRow("ClaimPeriodMM") & ""), "Old Claim Period (Months): " & Val(LastRow("ClaimPeriodMM") & ""), ClaimPeriodMM, "New Claim Period (Months): " & ClaimPeriodMM, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If Val(LastRow("ClaimPeriodDD") & "") <> ClaimPeriodDD Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ClaimPeriodDD", Val(LastRow("ClaimPeriodDD") & ""), "Old Claim Period (Days): " & Val(LastRow("ClaimPeriodDD") & ""), ClaimPeriodDD, "New Claim Period (Days): " & ClaimPeriodDD, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' Same three-way date handling, applied to the claim expiry date.
            If Not IsDateNull(LastRow("ClaimExpiryDate")) AndAlso Not IsDateNull(ClaimExpiryDate) Then
                If CDate(LastRow("ClaimExpiryDate")) <> CDate(ClaimExpiryDate) Then objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ClaimExpiryDate", CStr(LastRow("ClaimExpiryDate")), "Old ClaimExpiry Date: " & LastRow("ClaimExpiryDate"), CStr(ClaimExpiryDate), "New ClaimExpiry Date: " & ClaimExpiryDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(ClaimExpiryDate) Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ClaimExpiryDate", "", "Old ClaimExpiry Date: ", CStr(ClaimExpiryDate), "New ClaimExpiry Date: " & ClaimExpiryDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(LastRow("ClaimExpiryDate")) Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "ClaimExpiryDate", "", "Old ClaimExpiry Date: " & LastRow("ClaimExpiryDate"), "", "New ClaimExpiry Date: ", AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If

            ' Remarks and SecurityRemarks are free text, so any difference in characters or case
            ' writes an entry.
            If LastRow("Remarks").ToString <> Remarks Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Remarks", LastRow("Remarks").ToString, "Old Remarks: " & LastRow("Remarks").ToString, Remarks, "New Remarks: " & Remarks, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("SecurityRemarks").ToString <> SecurityRemarks Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "SecurityRemarks", LastRow("SecurityRemarks").ToString, "Old Security Remarks: " & LastRow("SecurityRemarks").ToString, SecurityRemarks, "New Security Remarks: " & SecurityRemarks, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If


            '@ Add Changes GivenByOtherBank , [OtherBankName] ,[OtherBankAcNo] ,[OtherBankGntNo] ,[OtherBankIssueDate] ,[OtherBankRemarks] --

            If Val(LastRow("GivenByOtherBank") & "") <> GivenByOtherBank Then
                ' GivenByOtherBank is compared numerically. In the descriptions, 0 is shown as NO
                ' and any other value as YES, so a change from 1 to 2 writes an entry whose old
                ' and new descriptions both read YES.
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "GivenByOtherBank", Val(LastRow("GivenByOtherBank") & ""), "Given By Other Bank: " & IIf(Val(LastRow("GivenByOtherBank") & "") = 0, "NO", "YES"), GivenByOtherBank, "Given By Other Bank: " & IIf(GivenByOtherBank = 0, "NO", "YES"), AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' The other-bank text fields follow the same null-as-empty string comparison used
            ' above.
            If LastRow("OtherBankName").ToString <> OtherBankName Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankName", LastRow("OtherBankName").ToString, "Other Bank Name (Old): " & LastRow("OtherBankName").ToString, OtherBankName, "Other Bank Name (New): " & OtherBankName, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("OtherBankAcNo").ToString <> OtherBankAcNo Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankAcNo", LastRow("OtherBankAcNo").ToString, "Other Bank AcNo (Old): " & LastRow("OtherBankAcNo").ToString, OtherBankAcNo, "Other Bank AcNo (New): " & OtherBankAcNo, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("OtherBankGntNo").ToString <> OtherBankGntNo Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankGntNo", LastRow("OtherBankGntNo").ToString, "Other Bank Guarantee No (Old): " & LastRow("OtherBankGntNo").ToString, OtherBankGntNo, "Other Bank Guarantee No (New): " & OtherBankGntNo, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            ' Three-way date handling again, this time for the other bank's issue date. The stored
            ' FieldName "OtherBankIssueDate" is what identifies these entries.
            If Not IsDateNull(LastRow("OtherBankIssueDate")) AndAlso Not IsDateNull(OtherBankIssueDate) Then
                If CDate(LastRow("OtherBankIssueDate")) <> CDate(OtherBankIssueDate) Then objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankIssueDate", CStr(LastRow("OtherBankIssueDate")), "Old ClaimExpiry Date: " & LastRow("OtherBankIssueDate"), CStr(OtherBankIssueDate), "New ClaimExpiry Date: " & OtherBankIssueDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(OtherBankIssueDate) Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankIssueDate", "", "Old ClaimExpiry Date: ", CStr(OtherBankIssueDate), "New ClaimExpiry Date: " & OtherBankIssueDate, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            ElseIf Not IsDateNull(LastRow("OtherBankIssueDate")) Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankIssueDate", "", "Old ClaimExpiry Date: " & LastRow("OtherBankIssueDate"), "", "New ClaimExpiry Date: ", AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)
            End If
            If LastRow("OtherBankRemarks").ToString <> OtherBankRemarks Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "OtherBankRemarks", LastRow("OtherBankRemarks").ToString, "Other Bank Guarantee Remarks (Old): " & LastRow("OtherBankRemarks").ToString, OtherBankRemarks, "Other Bank Guarantee Remarks (New): " & OtherBankRemarks, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, Nothing, Nothing)

            End If
            If Val(LastRow("Status") & "") <> Status Then
                ' Unlike the other entries, Status and Authorised pass 1 in the next-to-last
                ' argument of AddChanges instead of Nothing. How that value is used is decided
                ' inside AddChanges.
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Status", Val(LastRow("Status") & ""), "Status(Old): " & Val(LastRow("Status") & ""), Status, "Status(New): " & Status, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, 1, Nothing)
            End If
            If Val(LastRow("Authorised") & "") <> Authorised Then
                objCh.AddChanges(BranchCode, TID, "GuaranteeIssue", "Authorised", Val(LastRow("Authorised") & ""), "Authorised(Old): " & Val(LastRow("Authorised") & ""), Authorised, "Authorised(New): " & Authorised, AcNo, 0, newdate, Operator_Renamed, 0, 0, 0, DBNull.Value, AcNo, GuaranteeNo, 1, Nothing)
            End If

            ' Setting these to Nothing only drops the local references. Entries already handed to
            ' AddChanges are not affected.
            objCh = Nothing
            objRunNos = Nothing

        Catch ex As Exception
            ' Any failure, including the row lookup, is wrapped by LANVOVEXError with this
            ' method's name and the module name and then rethrown, so callers see the error rather
            ' than a silent partial audit.
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub


End Class
