' Writes an audit trail for a limit account by comparing the stored row in rsMain with the values
' currently held on the object. For each monitored field that differs, one entry is added through
' bChangeHistory.AddChanges. All entries from one call share a batch number taken from
' bRunningNumbers and are stamped with the branch working date and CorrOpr. Review dates are
' audited only for certain bank nature codes. Option Strict Off is needed because the IIf results
' are Object values that are compared and assigned late-bound.
Option Strict Off
Option Explicit On

Imports System.Transactions
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.DB
Imports Solroza.Banking.CBS.Enums

Partial Public Class bLimitAccount
    Inherits BusinessCommon

    ''' <summary>
    ''' Needs rsMain to hold at least one row with the prior values, and the object's properties to
    ''' hold the new values. If rsMain is empty, Rows(0) throws and the error is rethrown through
    ''' the Catch block. Fields are checked in a fixed order, so history entries are added in that
    ''' order.
    ''' </summary>
    Private Sub RecordChanges()
        Dim ObjHistory As bChangeHistory
        Dim Running As bRunningNumbers
        Dim rsTmp As DataRow
        Dim ValueDate As Object

        Dim CustomerID As Integer
        Dim HistorySerial As Integer
        Dim OldScheme As Short
        Dim OldPurpose As Short
        Dim OldIndustry As Short


        Try

            ObjHistory = New bChangeHistory()
            Running = New bRunningNumbers()
            CustomerID = gCustomerID(Acno)
            ' One batch ID is drawn for the whole call so every field change from this save can be
            ' grouped. It is drawn before any comparison, so a number is used up even when no
            ' field differs.
            HistorySerial = Running.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Running = Nothing
            ' Each entry is dated with the branch's working date rather than the system clock.
            ValueDate = FetchWorkingDate(BranchCode)
            rsTmp = rsMain.Rows(0)

            ' A null stored value is read as 0. For example, a stored DBNull SchemeID with
            ' mvarSchemeID = 0 counts as unchanged and adds no entry. With mvarSchemeID = 5, an
            ' entry is added whose description is "Old SchemeID:0". The IIf result is Object and
            ' is narrowed to Short implicitly.
            OldScheme = IIf(IsDBNull(rsTmp("SchemeID")), 0, rsTmp("SchemeID"))
            OldIndustry = IIf(IsDBNull(rsTmp("IndustryID")), 0, rsTmp("IndustryID"))
            OldPurpose = IIf(IsDBNull(rsTmp("PurposeID")), 0, rsTmp("PurposeID"))

            ' Null is read as 0 for the comparison only. When an entry is written, the old-value
            ' text is built from the raw cell with & "", so a null old Amount is recorded as an
            ' empty string, not "0".
            If IIf(IsDBNull(rsTmp("Amount")), 0, rsTmp("Amount")) <> Amount Then
                ' The arguments, in order, are the table and field name, the old value text with
                ' its description, the new value with its description, and the account, the
                ' working date and the operator. Acno and LimitNumber identify the limit. Every
                ' other AddChanges call here uses the same layout and changes only the field, the
                ' values and the labels.
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "Amount", rsTmp("Amount") & "", "Old Limit Amt:" & rsTmp("Amount"), Amount, "New Limit Amt:" & Amount, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If OldScheme <> mvarSchemeID Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "SchemeID", OldScheme & "", "Old SchemeID:" & OldScheme, mvarSchemeID, "New SchemeID:" & mvarSchemeID, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If OldPurpose <> mvarPurposeID Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "PurposeID", OldPurpose & "", "Old PurposeID:" & OldPurpose, mvarPurposeID, "New PurposeID:" & mvarPurposeID, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If OldIndustry <> mvarIndustryID Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "IndustryID", OldIndustry & "", "Old IndustryID:" & OldIndustry, mvarIndustryID, "New IndustryID:" & mvarIndustryID, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' An entry is written only when CompareDate reports the two dates as different. Null
            ' and time-of-day handling are whatever CompareDate applies to the raw cell and the
            ' property.
            If Not CompareDate(rsTmp("SanctionDate"), SanctionDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "SanctionDate", rsTmp("SanctionDate") & "", "Old SanctionDate:" & rsTmp("SanctionDate"), SanctionDate, "New Sanction Date:" & SanctionDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("EffectiveDate"), EffectiveDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "EffectiveDate", rsTmp("EffectiveDate") & "", "Old EffectiveDate:" & rsTmp("EffectiveDate"), EffectiveDate, "New Effective Date:" & EffectiveDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("RenewalDate"), RenewalDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "RenewalDate", rsTmp("RenewalDate") & "", "Old RenewalDate:" & rsTmp("RenewalDate"), RenewalDate, "New Renewal Date:" & RenewalDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' Margin, StockValue and DrawingPower use the same rule as Amount: null counts as 0
            ' when comparing, and as an empty string in the recorded old value.
            If IIf(IsDBNull(rsTmp("Margin")), 0, rsTmp("Margin")) <> MarginPercentage Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "Margin", rsTmp("Margin") & "", "Old Margin Perc:" & rsTmp("Margin"), MarginPercentage, "New Margin Perc:" & MarginPercentage, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(rsTmp("StockValue")), 0, rsTmp("StockValue")) <> StockValue Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "StockValue", rsTmp("StockValue") & "", "Old StockValue:" & rsTmp("StockValue"), StockValue, "New StockValue:" & StockValue, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(rsTmp("DrawingPower")), 0, rsTmp("DrawingPower")) <> DrawingPower Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DrawingPower", rsTmp("DrawingPower") & "", "Old DrawingPower:" & rsTmp("DrawingPower"), DrawingPower, "New DrawingPower:" & DrawingPower, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("DPEffectiveDate"), DPEffectiveDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DPEffectiveDate", rsTmp("DPEffectiveDate") & "", "Old DPEffectiveDate:" & rsTmp("DPEffectiveDate"), DPEffectiveDate, "New DPEffectiveDate:" & DPEffectiveDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(rsTmp("DocumentType")), 0, rsTmp("DocumentType")) <> DocumentType Then
                ' The new DocumentType is passed as its integer converted to text, so the recorded
                ' new value is a plain number.
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DocumentType", rsTmp("DocumentType") & "", "Old DocumentType:" & rsTmp("DocumentType"), CStr(CInt(DocumentType)), "New DocumentType:" & CStr(CInt(DocumentType)), Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(rsTmp("DocumentValue")), 0, rsTmp("DocumentValue")) <> DocumentValue Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DocumentValue", rsTmp("DocumentValue") & "", "Old DocumentValue:" & rsTmp("DocumentValue"), DocumentValue, "New DocumentType:" & DocumentValue, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If IIf(IsDBNull(rsTmp("StampAmount")), 0, rsTmp("StampAmount")) <> StampAmount Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "StampAmount", rsTmp("StampAmount") & "", "Old StampAmount:" & rsTmp("StampAmount"), StampAmount, "New StampAmount:" & StampAmount, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("DocumentDate"), DocumentDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DocumentDate", rsTmp("DocumentDate") & "", "Old DocumentDate:" & rsTmp("DocumentDate"), DocumentDate, "New DocumentDate:" & DocumentDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("DocEffectiveDate"), DocEffectiveDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DocEffectiveDate", rsTmp("DocEffectiveDate") & "", "Old DocEffectiveDate:" & rsTmp("DocEffectiveDate"), DocEffectiveDate, "New DocEffectiveDate:" & DocEffectiveDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("DocRenewalDate"), DocRenewalDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DocRenewalDate", rsTmp("DocRenewalDate") & "", "Old Doc RenewalDate:" & rsTmp("DocRenewalDate"), DocRenewalDate, "New Doc RenewalDate:" & DocRenewalDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' A text field that is null is read as an empty string. A null stored DocDetails
            ' therefore matches an empty new DocDetails, and no entry is added.
            If IIf(IsDBNull(rsTmp("DocDetails")), "", rsTmp("DocDetails")) <> DocDetails Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "DocDetails", rsTmp("DocDetails") & "", "Old Document Details:" & rsTmp("DocDetails"), DocDetails, "New Document Details:" & DocDetails, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' StockFreq is compared against 0 when null, and its new value is recorded as integer
            ' text, as with DocumentType.
            If IIf(IsDBNull(rsTmp("StockFreq")), 0, rsTmp("StockFreq")) <> StockFreq Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "StockFreq", rsTmp("StockFreq") & "", "Old Stock Freq:" & rsTmp("StockFreq"), CStr(CInt(StockFreq)), "New Stock Freq:" & CStr(CInt(StockFreq)), Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("StockEffectiveDate"), StockEffectiveDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "StockEffectiveDate", rsTmp("StockEffectiveDate") & "", "Old Stock EffectiveDate:" & rsTmp("StockEffectiveDate"), StockEffectiveDate, "New Stock EffectiveDate:" & StockEffectiveDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("StockRenewalDate"), StockRenewalDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "StockRenewalDate", rsTmp("StockRenewalDate") & "", "Old Stock RenewalDate:" & rsTmp("StockRenewalDate"), StockRenewalDate, "New Stock RenewalDate:" & StockRenewalDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' InspFreq is handled like StockFreq: null compares as 0, and the new value is written
            ' as integer text.
            If IIf(IsDBNull(rsTmp("InspFreq")), 0, rsTmp("InspFreq")) <> InspFreq Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "InspFreq", rsTmp("InspFreq") & "", "Old Inspection Freq:" & rsTmp("InspFreq"), CStr(CInt(InspFreq)), "New Inspection Freq:" & CStr(CInt(InspFreq)), Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' InspBy is handled like DocDetails: a null stored value equals an empty new value.
            If IIf(IsDBNull(rsTmp("InspBy")), "", rsTmp("InspBy")) <> InspBy Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "InspBy", rsTmp("InspBy") & "", "Old Inspection By:" & rsTmp("InspBy"), InspBy, "New Inspection By:" & InspBy, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("InspDate"), InspDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "InspDate", rsTmp("InspDate") & "", "Old Inspection Date:" & rsTmp("InspDate"), InspDate, "New Inspection Date:" & InspDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            If Not CompareDate(rsTmp("InspRenewalDate"), InspRenewalDate) Then
                ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "InspRenewalDate", rsTmp("InspRenewalDate") & "", "Old Inspection Ren Date:" & rsTmp("InspRenewalDate"), InspRenewalDate, "New Inspection Ren Date:" & InspRenewalDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
            End If

            ' ReviewDate and NextReviewDate are compared only when getBankNature returns 11 or 20.
            ' For any other return value, changes to these two dates leave no history entry.
            ' getBankNature can be called twice here, once for each side of the OrElse.
            If getBankNature() = 11 OrElse getBankNature() = 20 Then
                If Not CompareDate(rsTmp("ReviewDate"), ReviewDate) Then
                    ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "ReviewDate", rsTmp("ReviewDate") & "", "Old Review Date:" & rsTmp("ReviewDate"), ReviewDate, "New Review Date:" & ReviewDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
                If Not CompareDate(rsTmp("NextReviewDate"), NextReviewDate) Then
                    ObjHistory.AddChanges(BranchCode, HistorySerial, "LimitAccount", "NextReviewDate", rsTmp("NextReviewDate") & "", "Old Review Ren Date:" & rsTmp("NextReviewDate"), NextReviewDate, "New Review Ren Date:" & NextReviewDate, Acno, 0, ValueDate, CorrOpr, 0, 0, 0, DBNull.Value, Acno, LimitNumber, Nothing, Nothing)
                End If
            End If

        Catch ex As Exception
            ' Any exception is wrapped with this method's name and the module name and then
            ' rethrown, so the caller sees a failure rather than a partial silent success.
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            ' Both references are cleared on success and on failure.
            ObjHistory = Nothing
            Running = Nothing
        End Try

    End Sub

End Class
