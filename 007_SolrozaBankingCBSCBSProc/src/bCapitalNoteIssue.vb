' Manages one capital note issue record and turns the bids received for it into funded deposits.
' GetRecord loads the stored row into rsMain and copies it into the properties through
' FillProperties. InsertUpdateRecord writes the properties back through FillRs, and on updates it
' first logs each changed field with RecordChanges. SelectBids allocates the issue amount to bid
' legs from the lowest rate upward, shares the amount out in proportion among bids at the same
' rate, and prices each allocation at a discount. GenerateCapitalNoteBidds checks the issue and
' every debit before posting anything. It then debits each bidder, opens and credits a deposit
' account, and records the final terms on the bid; the issue is marked expired only when no error
' was collected.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCapitalNoteIssue
    Inherits BusinessCommon
    ''' <summary>
    ''' Holds the loaded record as row 0. GetRecord, FillProperties, FillRs, RecordChanges and
    ''' InsertUpdateRecord all read or replace it, so it must hold a row before any of them except
    ''' GetRecord touches Rows(0).
    ''' </summary>
    Dim rsMain As DataTable
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCapitalBidderMst"

    Dim mvarCurrency As String
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrency
        End Get
        Set(ByVal value As String)
            mvarCurrency = value
        End Set
    End Property

    Dim mvarAcType As Integer
    Public Property AcType() As Integer
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal value As Integer)
            mvarAcType = value
        End Set
    End Property

    Dim mvarIssueDate As Object
    Public Property IssueDate() As Object
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal value As Object)
            mvarIssueDate = value
        End Set
    End Property

    Dim mvarEndDate As Object
    Public Property EndDate() As Object
        Get
            EndDate = mvarEndDate
        End Get
        Set(ByVal value As Object)
            mvarEndDate = value
        End Set
    End Property

    ''' <summary>
    ''' The backing field is an Object but the getter converts it with CDec, so an instance whose
    ''' amount was never set reads as 0.
    ''' </summary>
    Dim mvarIssueAmount As Object
    Public Property IssueAmount() As Decimal
        Get
            IssueAmount = CDec(mvarIssueAmount)
        End Get
        Set(ByVal value As Decimal)
            mvarIssueAmount = value
        End Set
    End Property

    Dim mvarRemarks As String
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    Dim mvarStatus As Integer
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Dim mvarEntryDate As Object
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Dim mvarOperatorId As Integer
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperatorId
        End Get
        Set(ByVal value As Integer)
            mvarOperatorId = value
        End Set
    End Property

    ''' <summary>
    ''' A nonzero value makes GenerateCapitalNoteBidds refuse the issue, and that method sets it to
    ''' 1 once every allocation has been posted without error.
    ''' </summary>
    Dim mvarIsExpired As Integer
    Public Property IsExpired() As Integer
        Get
            IsExpired = mvarIsExpired
        End Get
        Set(ByVal value As Integer)
            mvarIsExpired = value
        End Set
    End Property

    ''' <summary>
    ''' Passed as a Short node number on every change-history entry written by RecordChanges, so it
    ''' must fit in a Short.
    ''' </summary>
    Public NodeId As Integer
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull text becomes "" and DBNull numbers become
    ''' 0, which undoes the null mapping that FillRs applies on the way out.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                CurrencyCode = CStr(IIf(IsDBNull(.Item("CurrencyCode")) = True, "", .Item("CurrencyCode")))
                AcType = CInt(IIf(IsDBNull(.Item("AcType")) = True, 0, .Item("AcType")))
                ' Date columns are not null-checked here; they pass through GetDateForDB in both
                ' directions.
                IssueDate = GetDateForDB(.Item("IssueDate"))
                EndDate = GetDateForDB(.Item("EndDate"))
                IssueAmount = CDec(IIf(IsDBNull(.Item("IssueAmount")) = True, 0, .Item("IssueAmount")))
                Remarks = CStr(IIf(IsDBNull(.Item("Remarks")) = True, "", .Item("Remarks")))
                Status = CInt(IIf(IsDBNull(.Item("Status")) = True, 0, .Item("Status")))
                EntryDate = GetDateForDB(.Item("EntryDate"))
                OperatorId = CInt(IIf(IsDBNull(.Item("Opr")) = True, 0, .Item("Opr")))
                IsExpired = CInt(IIf(IsDBNull(.Item("IsExpired")) = True, 0, .Item("IsExpired")))
            End With
        Catch insException As Exception
            Throw LANVOVEXError(insException, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, turning "" and 0 into DBNull. For example,
    ''' AcType 0 is stored as DBNull and read back by FillProperties as 0, so zero and empty values
    ''' round-trip unchanged.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain.Rows(0)
                .Item("CurrencyCode") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
                .Item("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
                .Item("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
                .Item("IssueDate") = GetDateForDB(IssueDate)
                .Item("EndDate") = GetDateForDB(EndDate)
                .Item("IssueAmount") = IIf(IssueAmount = 0, DBNull.Value, IssueAmount)
                .Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Item("EntryDate") = GetDateForDB(EntryDate)
                .Item("Opr") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
                ' Unlike the other numeric columns, IsExpired is never written as DBNull, so 0 is
                ' stored as 0.
                .Item("IsExpired") = IIf(IsExpired = 0, 0, IsExpired)
            End With
        Catch insException As Exception
            Throw LANVOVEXError(insException, "AutoNo", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Saves the properties as a new or changed record. Insert, or any call made before a record is
    ''' loaded, adds a new row to rsMain. Update reuses row 0, logs differences, fills the row, and
    ''' passes the table to the data layer, which returns the success flag.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim rsUpdate As dCapitalNoteIssue
            Dim JustInsertedRow As DataRow
            Dim RetVal As Boolean
            rsUpdate = New dCapitalNoteIssue
            Dim ActualUpdate As Enums.EnumClass.DataUpdateEnum
            ActualUpdate = UpdateMode
            ' With nothing loaded there is no row to update, so the mode is forced to Insert
            ' whatever the caller passed.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                ActualUpdate = DataUpdateEnum.Insert
            End If

            ' Reloads rsMain through GetRecord with id 0. The new row is then built from that
            ' table's columns, which gives it the layout FillRs expects.
            If ActualUpdate = DataUpdateEnum.Insert Then GetRecord(0)
            If ActualUpdate = DataUpdateEnum.Insert Then
                JustInsertedRow = rsMain.NewRow
                rsMain.Rows.Add(JustInsertedRow)
            Else
                JustInsertedRow = rsMain.Rows(0)
                ' Must run before FillRs, because row 0 still holds the stored values at this
                ' point; once FillRs overwrites them there is nothing left to compare against.
                RecordChanges()
            End If
            FillRs()
            RetVal = rsUpdate.InsertUpdateRecord(rsMain)
            ' Re-reads the row after the save, so the properties reflect what was written, with
            ' DBNull values mapped back to "" or 0.
            FillProperties()
            rsUpdate = Nothing
            Return (RetVal)
        Catch insException As Exception
            Throw LANVOVEXError(insException, "AutoNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes one change-history entry for each field whose stored value in row 0 differs from the
    ''' current property. All entries from one call share one batch number and carry the record's
    ''' Auto key, the old and new values as text, and OperatorId as both operator fields.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim mIscahnged As Boolean

            Dim mWorkingDate As Object
            ' The working date fetched with 9999 is stamped on every history entry of this call.
            mWorkingDate = FetchWorkingDate(9999)
            Dim ARs As New bRunningNumbers
            Dim mAuto As Integer
            ' A new batch number is drawn on every call, before any field is compared, even when
            ' no field turns out to differ.
            mAuto = CInt(ARs.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
            Dim mAccountType As Integer
            Dim mCurrencycode As String
            Dim mAutoBid As Integer
            Dim mIssueDate As Object
            Dim mEndDate As Object
            Dim mIssueAmount As Object
            Dim mRemarks As String
            Dim mStatus As Integer
            Dim mEntryDate As Object
            Dim mOperatorId As Integer
            Dim mIsExpired As Integer


            With rsMain
                ' Reads the old values from the stored row using the same null-to-default mapping
                ' as FillProperties, so an empty column and a "" or 0 property compare as equal.
                mAutoBid = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, CInt(0), .Rows(0).Item("Auto"))
                mCurrencycode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")) = True, "", .Rows(0).Item("CurrencyCode"))
                mAccountType = IIf(IsDBNull(.Rows(0).Item("AcType")) = True, CInt(0), .Rows(0).Item("AcType"))
                mIssueDate = GetDateForDB(.Rows(0).Item("IssueDate"))
                mEndDate = GetDateForDB(.Rows(0).Item("EndDate"))
                mIssueAmount = IIf(IsDBNull(.Rows(0).Item("IssueAmount")) = True, 0, .Rows(0).Item("IssueAmount"))
                mRemarks = IIf(IsDBNull(.Rows(0).Item("Remarks")) = True, "", .Rows(0).Item("Remarks"))
                mStatus = IIf(IsDBNull(.Rows(0).Item("Status")) = True, CInt(0), .Rows(0).Item("Status"))
                mEntryDate = GetDateForDB(.Rows(0).Item("EntryDate"))
                mOperatorId = IIf(IsDBNull(.Rows(0).Item("Opr")) = True, CInt(0), .Rows(0).Item("Opr"))
                mIsExpired = IIf(IsDBNull(.Rows(0).Item("IsExpired")) = True, CInt(0), .Rows(0).Item("IsExpired"))
            End With

            Dim ObjHistory As New bChangeHistory

            ' Each field follows the same pattern: an equal value does nothing, and a different
            ' value adds one entry naming the field with its old and new text.
            If mCurrencycode = CurrencyCode Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "CurrencyCode", mCurrencycode, "Old CurrencyCode: " & mCurrencycode, CurrencyCode, "New CurrencyCode: " & CurrencyCode, 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            If mAccountType = AcType Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "AcType", CStr(mAccountType), "Old AcType: " & CStr(mAccountType), CStr(AcType), "New AcType: " & CStr(AcType), 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            ' Dates are compared after CDate, so two values that format differently but give the
            ' same date are not logged as a change.
            If CDate(mIssueDate) = CDate(IssueDate) Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "IssueDate", CStr(mIssueDate), "Old IssueDate: " & mIssueDate, CStr(IssueDate), "New IssueDate: " & IssueDate, 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            If CDate(mEndDate) = CDate(EndDate) Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "EndDate", CStr(mEndDate), "Old EndDate: " & mEndDate, CStr(EndDate), "New EndDate: " & EndDate, 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            ' The stored amount is converted with CDec so that it is compared numerically with the
            ' Decimal property, not as text.
            If CDec(mIssueAmount) = IssueAmount Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "IssueAmount", CStr(mIssueAmount), "Old IssueAmount: " & CStr(mIssueAmount), CStr(IssueAmount), "New IssueAmount: " & CStr(IssueAmount), 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            If mRemarks = Remarks Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "Remarks", mRemarks, "Old Remarks: " & mRemarks, Remarks, "New Remarks: " & Remarks, 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            If mStatus = Status Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "Status", CStr(mStatus), "Old Status: " & CStr(mStatus), CStr(Status), "New Status: " & CStr(Status), 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If
            If CDate(mEntryDate) = CDate(EntryDate) Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "EntryDate", CStr(mEntryDate), "Old EntryDate: " & mEntryDate, CStr(EntryDate), "New EntryDate: " & EntryDate, 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            If mOperatorId = OperatorId Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "OperatorId", CStr(mOperatorId), "Old OperatorId: " & CStr(mOperatorId), CStr(OperatorId), "New OperatorId: " & CStr(OperatorId), 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If

            If mIsExpired = IsExpired Then
            Else
                mIscahnged = True
                ObjHistory.AddChanges(9999, mAuto, "CapitalNoteIssue", "IsExpired", CStr(mIsExpired), "Old IsExpired: " & CStr(mIsExpired), CStr(IsExpired), "New IsExpired: " & CStr(IsExpired), 0, 0, mWorkingDate, OperatorId, OperatorId, 1, CShort(NodeId), DBNull.Value, mAutoBid, 0, 0, Nothing)
            End If
        Catch insException As Exception
            Throw LANVOVEXError(insException, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Collects messages from GenerateCapitalNoteBidds, separated by "|". It is cleared at the
    ''' start of that method and is nonempty afterwards whenever something failed.
    ''' </summary>
    Private mvarErrorStr As String = String.Empty
    Public Property ErrorStr As String
        Get
            Return mvarErrorStr
        End Get
        Set(value As String)
            mvarErrorStr = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the allocation table for one issue, or Nothing when the issue or its bids cannot be
    ''' found. Each bid row can provide two legs (Amount1/Rate1 and Amount2/Rate2). The legs are
    ''' filled in ascending rate order until the issue amount is used up, and each allocation is
    ''' priced by AddRowInBidDataTable.
    ''' </summary>
    Public Function SelectBids(ByVal CapitalNoteAuto As Integer) As DataTable
        Dim RetTable As DataTable
        Try
            RetTable = Nothing

            ' Uses a separate instance to load the issue, so the properties and rsMain of the
            ' current object are left as they were.
            Dim ObjCapitalNote As New bCapitalNoteIssue
            If ObjCapitalNote.GetRecord(CapitalNoteAuto) = False Then
                ObjCapitalNote = Nothing
                Return RetTable
            End If

            Dim ObjBids As New bCapitalNoteBidRec
            Dim rsAllBids As DataTable = ObjBids.GetCapitalNoteBids(CapitalNoteAuto)

            ' Both no table and an empty table give the same Nothing result that
            ' GenerateCapitalNoteBidds treats as "no bids".
            If IsNothing(rsAllBids) = True Then Return RetTable
            If rsAllBids.Rows.Count = 0 Then Return RetTable


            ObjBids = Nothing

            Dim AcType As Integer = CInt(ObjCapitalNote.AcType)
            Dim AmountToProcess As Decimal = CDec(ObjCapitalNote.IssueAmount)

            Dim ObjAcType As New bAccountType
            ObjAcType.GetRecord(CShort(ObjCapitalNote.AcType), CStr(ObjCapitalNote.CurrencyCode))
            ' The term in days comes from the account type's MaximumPeriod for the issue's type
            ' and currency, and it is used for every allocation's discount.
            Dim DaysToMaturity As Integer = ObjAcType.MaximumPeriod
            ObjAcType = Nothing
            ObjCapitalNote = Nothing

            ' A working table with one row per bid leg. Processed marks the legs already
            ' allocated, so that a group of legs at the same rate is handled only once.
            Dim NewDt As New DataTable
            NewDt.Columns.Add("Auto", GetType(Long))
            NewDt.Columns.Add("RateType", GetType(Integer))
            NewDt.Columns.Add("AcNo", GetType(Long))
            NewDt.Columns.Add("Amount", GetType(Decimal))
            NewDt.Columns.Add("Rate", GetType(Decimal))
            NewDt.Columns.Add("Processed", GetType(Boolean))

            For Each dr As DataRow In rsAllBids.Rows
                ' A leg is included only when both its amount and its rate are present and greater
                ' than zero; a bid with only one valid leg contributes one row.
                If dr.IsNull("Amount1") = False AndAlso dr.Item("Amount1") > 0 AndAlso dr.IsNull("Rate1") = False AndAlso dr.Item("Rate1") > 0 Then
                    Dim NewRow As DataRow = NewDt.NewRow()
                    NewRow.Item("Auto") = dr.Item("Auto")
                    NewRow.Item("RateType") = 1
                    NewRow.Item("AcNo") = dr.Item("BidderAcNo")
                    NewRow.Item("Amount") = dr.Item("Amount1")
                    NewRow.Item("Rate") = dr.Item("Rate1")
                    NewRow.Item("Processed") = False
                    NewDt.Rows.Add(NewRow)
                End If

                If dr.IsNull("Amount2") = False AndAlso dr.Item("Amount2") > 0 AndAlso dr.IsNull("Rate2") = False AndAlso dr.Item("Rate2") > 0 Then
                    Dim NewRow As DataRow = NewDt.NewRow()
                    NewRow.Item("Auto") = dr.Item("Auto")
                    NewRow.Item("RateType") = 2
                    NewRow.Item("AcNo") = dr.Item("BidderAcNo")
                    NewRow.Item("Amount") = dr.Item("Amount2")
                    NewRow.Item("Rate") = dr.Item("Rate2")
                    NewRow.Item("Processed") = False
                    NewDt.Rows.Add(NewRow)
                End If
            Next

            ' The result table. AcNo is a String column here, although the working table holds it
            ' as a Long.
            RetTable = New DataTable
            RetTable.Columns.Add("Auto", GetType(Long))
            RetTable.Columns.Add("RateType", GetType(Integer))
            RetTable.Columns.Add("AcNo", GetType(String))
            RetTable.Columns.Add("Amount", GetType(Decimal))
            RetTable.Columns.Add("Rate", GetType(Decimal))
            RetTable.Columns.Add("DiscountAmount", GetType(Decimal))
            RetTable.Columns.Add("InterestAmount", GetType(Decimal))
            RetTable.Columns.Add("AcName", GetType(String))

            Dim drNew As DataRow
            Dim view As DataView = NewDt.DefaultView
            ' Ascending rate order means the cheapest offers are filled first.
            view.Sort = "Rate Asc"
            For Each Drv As DataRowView In view
                ' Once the issue amount is fully allocated, every remaining, higher-rate leg is
                ' left out.
                If AmountToProcess <= 0 Then Exit For

                drNew = Drv.Row
                ' Legs already allocated as part of an earlier same-rate group are skipped when
                ' the sorted view reaches them.
                If CBool(drNew.Item("Processed")) = True Then Continue For
                ' Finds every leg offering the current rate, and sums their amounts to decide
                ' between a single allocation and a shared one.
                Dim drSelect() As DataRow = NewDt.Select(String.Format("Rate={0}", drNew.Item("Rate")))
                Dim NewObj As Object = NewDt.Compute("SUM(Amount)", String.Format("Rate={0}", drNew.Item("Rate")))
                Dim TotalOffers As Decimal
                If IsDBNull(NewObj) = True Then
                    TotalOffers = 0
                Else
                    TotalOffers = CDec(NewObj)
                End If
                If drSelect.Length = 0 Then Continue For
                ' A lone offer at this rate gets the smaller of its amount and what remains. For
                ' example, with 300 remaining, an offer of 500 is cut to 300 and the remainder
                ' drops to 0.
                If drSelect.Length = 1 Then
                    Dim Amount As Decimal = CDec(drNew.Item("Amount"))
                    If Amount > AmountToProcess Then
                        Amount = AmountToProcess
                        AmountToProcess = 0
                    Else
                        AmountToProcess = AmountToProcess - Amount
                    End If

                    AddRowInBidDataTable(RetTable, CLng(drNew.Item("AcNo")), Amount, CDec(drNew.Item("Rate")), DaysToMaturity, CLng(drNew.Item("Auto")), CInt(drNew.Item("RateType")))
                    drNew.Item("Processed") = True
                Else
                    ' Several offers at the same rate share what remains in proportion to their
                    ' amounts. With 1000 remaining and offers of 600 and 900 (total 1500), the
                    ' ratio is 1000/1500 and the shares round to 400.00 and 600.00. When the
                    ' offers total less than what remains, the ratio exceeds 1 and each offer
                    ' keeps its full amount.
                    Dim n As Integer = drSelect.Length

                    Dim ratio As Decimal = (AmountToProcess / TotalOffers)
                    Dim Amount As Decimal
                    Dim NewProposedAmount As Decimal
                    For Each drInner As DataRow In drSelect
                        ' Stops handing out shares once 0.1 or less is left, so rounding leftovers
                        ' do not produce tiny allocations.
                        If Convert.ToDouble(AmountToProcess) <= 0.1 Then Exit For

                        NewProposedAmount = Math.Round((ratio * CDec(drInner.Item("Amount"))), 2)
                        Amount = CDec(drInner.Item("Amount"))
                        ' A share is never larger than the amount the bidder offered.
                        If NewProposedAmount < Amount Then Amount = NewProposedAmount

                        AmountToProcess = AmountToProcess - Amount
                        AddRowInBidDataTable(RetTable, CLng(drInner.Item("AcNo")), Amount, CDec(drInner.Item("Rate")), DaysToMaturity, CLng(drInner.Item("Auto")), CInt(drInner.Item("RateType")))
                        drInner.Item("Processed") = True
                        n -= 1
                    Next
                End If
            Next
        Catch insException As Exception
            Throw LANVOVEXError(insException, "SelectBids", gModuleName)
        End Try
        Return RetTable
    End Function

    ''' <summary>
    ''' Adds one priced allocation. DiscountAmount = Amount / (1 + Rate/100 × Days/360), rounded to
    ''' 2 places, and InterestAmount is the remainder. For example, 1000 at 5% for 180 days gives
    ''' 1000/1.025 = 975.61 and interest 24.39.
    ''' </summary>
    Private Sub AddRowInBidDataTable(ByVal dt As DataTable, ByVal AcNo As Long, ByVal Amount As Decimal, ByVal Rate As Decimal, ByVal DaysToMaturity As Integer, ByVal AutoNo As Long, ByVal RateType As Integer)
        Dim DiscountedAmount As Decimal = CDec(CDbl(Amount) / (1 + (CDbl(Rate / 100) * (DaysToMaturity / 360))))
        DiscountedAmount = Math.Round(DiscountedAmount, 2)
        Dim NewRow As DataRow = dt.NewRow()
        NewRow.Item("Auto") = AutoNo
        NewRow.Item("RateType") = RateType
        NewRow.Item("AcNo") = AcNo
        NewRow.Item("Amount") = Amount
        NewRow.Item("Rate") = Rate
        NewRow.Item("DiscountAmount") = DiscountedAmount
        NewRow.Item("InterestAmount") = Amount - DiscountedAmount
        ' The account name is looked up with gAccountName for display in the result.
        NewRow.Item("AcName") = gAccountName(AcNo)
        dt.Rows.Add(NewRow)
    End Sub

    ''' <summary>
    ''' Posts all allocations for one issue on WorkingDate. It returns False with ErrorStr set when
    ''' any check fails, and it also returns False when any posting step failed. Postings that
    ''' succeeded before a later failure are not undone here.
    ''' </summary>
    Public Function GenerateCapitalNoteBidds(ByVal CapitalNoteAuto As Long, ByVal EntryNode As Integer, ByVal OperatorId As Integer, ByVal WorkingDate As Object) As Boolean
        Dim RetVal As Boolean = True
        Try
            Dim gCurrencyCode As String = String.Empty
            Dim gAccountName As String = String.Empty
            Dim ObjAcTypeBr As bAccountTypeBr = Nothing

            Dim gAcNo As Long
            Dim mBranchCode As Integer
            Dim gAmount As Decimal
            Dim gRate As Decimal
            Dim EnumDataUpdate As DataUpdateEnum
            Dim objAc As bAccounts

            ErrorStr = ""

            ' A missing working date stops the run before anything is loaded.
            If IsDateNull(WorkingDate) Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0323")
                Return False
            End If

            Dim TCapitalNoteIssue As New bCapitalNoteIssue
            If TCapitalNoteIssue.GetRecord(CapitalNoteAuto) = False Then
                TCapitalNoteIssue = Nothing
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0324")
                Return False
            End If

            ' An issue already marked expired cannot be processed again. This keeps a second run
            ' from posting the same allocations twice.
            If TCapitalNoteIssue.IsExpired <> 0 Then
                TCapitalNoteIssue = Nothing
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0325")
                Return False
            End If
            ' The same message is used when the issue's end date is already before the working
            ' date.
            If CDate(TCapitalNoteIssue.EndDate) < CDate(WorkingDate) Then
                TCapitalNoteIssue = Nothing
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0325")
                Return False
            End If
            Dim AcType As Integer = TCapitalNoteIssue.AcType
            gCurrencyCode = TCapitalNoteIssue.CurrencyCode

            ' The allocations are computed fresh here with SelectBids, not taken from an earlier
            ' result.
            Dim dtBids As DataTable = SelectBids(CInt(CapitalNoteAuto))
            If IsNothing(dtBids) = True OrElse dtBids.Rows.Count <= 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0326")
                Return False
            End If

            Dim ObjAcType As New bAccountType
            ObjAcType.GetRecord(CShort(AcType), gCurrencyCode)
            Dim Maturity As Integer = ObjAcType.MaximumPeriod
            ObjAcType = Nothing
            ' One transaction object is reused for every row in the validation pass, which only
            ' sets fields and calls IsValid and does not save anything.
            Dim ObjDailyTrans As bDailyTransactions = New bDailyTransactions

            ' First pass: checks the debit for every allocation, so that a single bad account
            ' stops the whole run before any money moves.
            For Each dr As DataRow In dtBids.Rows
                gAcNo = CLng(dr.Item("AcNo"))
                mBranchCode = gBranchCode(gAcNo)
                gAmount = CDec(dr.Item("DiscountAmount"))

                With ObjDailyTrans
                    .TrnProcessType = TransProcessEnum.OtherScreen
                    .AcNo = gAcNo
                    .BranchCode = mBranchCode
                    .TrnDate = WorkingDate
                    .TrnType = 3
                    .CrDr = TransactionNatureEnum.OutWardSecond
                    .Particulars = "Capital Note Issued @ " & dr.Item("Rate") & "% For " & Maturity & " Days"
                    .SystemGenerated = 1
                    .OperatorID = OperatorId
                    .Supervisor = OperatorId
                    .Amount = gAmount
                    .VoucherTakenFrom = ModuleTypesEnum.OthersModule
                    .VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                    .PrintImmediate = 1
                    .TransactionCode = .BranchCode
                    .EntryNode = EntryNode
                    .EntryTime = Date.Now
                    .AuthorisationNode = EntryNode
                    .AuthorisationTime = .EntryTime
                    .ChequeDate = WorkingDate
                    ' Errors from all rows are collected, each prefixed with its account number,
                    ' and not just the first one found.
                    If .IsValid() = False Then
                        ErrorStr &= String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0327"), gAcNo) & .ErrorStr & "|"
                        RetVal = False
                    End If
                End With
            Next
            ' No posting happens unless every debit passed validation.
            If RetVal = False Then
                ObjDailyTrans = Nothing
                Return False
            End If
            Dim BidObj As New dCapitalNoteBidRec
            ' Every bid row of the issue is loaded once, updated as allocations succeed, and saved
            ' in one call after the loop.
            Dim dtAllBids As DataTable = BidObj.GetAllCapitalNoteBids(CInt(CapitalNoteAuto))
            Dim gCustomerNumber As Long
            For Each dr As DataRow In dtBids.Rows
                gAcNo = CLng(dr.Item("AcNo"))
                mBranchCode = gBranchCode(gAcNo)
                gAmount = CDec(dr.Item("DiscountAmount"))
                gRate = CDec(dr.Item("Rate"))
                Dim gMatureAmount As Decimal = CDec(dr.Item("Amount"))
                objAc = New bAccounts
                ' The bidder's account supplies the customer number and name that the new deposit
                ' account copies.
                objAc.GetRecord(gAcNo, Nothing, 0, 0, True, True)
                gCustomerNumber = objAc.CustomerNumber
                gAccountName = objAc.Name
                Dim gVoucherScrollno As Long = 0
                Dim gTDBatchNumber As Long = 0
                '*******Debit From Deposit Ac no =============
                ObjDailyTrans = New bDailyTransactions
                ' Debits the bidder's account with the discounted amount, using the same settings
                ' that passed validation.
                ObjDailyTrans.TrnProcessType = TransProcessEnum.OtherScreen
                ObjDailyTrans.AcNo = gAcNo
                ObjDailyTrans.BranchCode = mBranchCode
                ObjDailyTrans.TrnDate = WorkingDate
                ObjDailyTrans.TrnType = 3
                ObjDailyTrans.CrDr = TransactionNatureEnum.OutWardSecond
                ObjDailyTrans.Particulars = "Capital Note Issued @ " & Math.Round(gRate, 2).ToString("0.00") & "% For " & Maturity & " Days"
                ObjDailyTrans.SystemGenerated = 1
                ObjDailyTrans.OperatorID = OperatorId
                ObjDailyTrans.Supervisor = OperatorId
                ObjDailyTrans.Amount = gAmount
                ObjDailyTrans.VoucherTakenFrom = ModuleTypesEnum.OthersModule
                ObjDailyTrans.VoucherType = VoucherTypesEnum.OTHERSVOUCHER
                ObjDailyTrans.PrintImmediate = 1
                ObjDailyTrans.TransactionCode = ObjDailyTrans.BranchCode
                ObjDailyTrans.EntryNode = CShort(EntryNode)
                ObjDailyTrans.EntryTime = Date.Now()
                ObjDailyTrans.AuthorisationNode = CShort(EntryNode)
                ObjDailyTrans.AuthorisationTime = ObjDailyTrans.EntryTime
                ObjDailyTrans.ChequeDate = WorkingDate
                EnumDataUpdate = DataUpdateEnum.Insert
                ' When the debit fails, the bid is skipped entirely: no deposit account is opened
                ' and the bid row is not updated.
                If ObjDailyTrans.InsertUpdateRecord(EnumDataUpdate) = False Then
                    ErrorStr &= ObjDailyTrans.ErrorStr & "|"
                    Continue For
                End If
                ' The debit's scroll ID and TD batch number are kept so that the deposit credit
                ' below is posted under the same numbers.
                gVoucherScrollno = ObjDailyTrans.ScrollID
                gTDBatchNumber = ObjDailyTrans.TDBatchNumber
                ' A fresh transaction object for the credit, so that nothing from the debit
                ' carries over.
                ObjDailyTrans = New bDailyTransactions
                '***********Deposit Ac no's---------
                objAc = New bAccounts
                If IsNothing(ObjAcTypeBr) = True Then ObjAcTypeBr = New bAccountTypeBr
                ObjAcTypeBr.GetRecord(AcType, mBranchCode, gCurrencyCode, True)
                ' The branch's account sequence for this type is incremented in memory, and the
                ' new value forms the last part of the new account number.
                ObjAcTypeBr.LastAccountNumber = ObjAcTypeBr.LastAccountNumber + 1

                ' The number is built from the branch padded to 4 digits, the type padded to 3 and
                ' the sequence padded to 6. Branch 12, type 5 and sequence 42 give
                ' "0012005000042", which is 12005000042 as a Long.
                Dim gOpeningNo As Long = CLng(Right("0000" & mBranchCode, 4) & Right("000" & AcType, 3) & Right("000000" & ObjAcTypeBr.LastAccountNumber, 6))

                objAc.NewAccountInitialise()
                With objAc
                    .AcNo = gOpeningNo
                    .CustomerNumber = CInt(gCustomerNumber)
                    .Name = gAccountName
                    .BranchCode = CInt(mBranchCode)
                    .AcType = CShort(AcType)
                    .CurrencyCode = gCurrencyCode
                    .BaseType = 6
                    .Authorised = 0
                    .Status = AccountStatusEnum.Active
                    .OpeningDate = WorkingDate
                    .ProcessOver = 1
                    .GeneralDetProccess = 1
                    .NomineesProcess = 1
                    .JointProcess = 1
                    .RemarksProcess = 1
                    ' By pass Minimum Balance check 
                    .IsAcOpenedFromCapitalNotes = True

                    EnumDataUpdate = DataUpdateEnum.Insert
                    ' A failed account insert adds its message, but the credit below is still
                    ' attempted for the same number.
                    If .InsertUpdateRecord(EnumDataUpdate) = False Then
                        ErrorStr &= .ErrorStr & "|"
                    End If
                End With
                ' The credit carries its deposit details through Accounts.DepositMaster, which is
                ' always set to a new instance for each bid.
                If ObjDailyTrans.Accounts Is Nothing Then ObjDailyTrans.Accounts = New bAccounts
                ObjDailyTrans.Accounts.DepositMaster = New bDepositMaster
                With ObjDailyTrans
                    .TrnProcessType = TransProcessEnum.OtherScreen
                    .AcNo = gOpeningNo
                    .DepositNumber = 0
                    .BranchCode = CInt(mBranchCode)
                    .TrnDate = WorkingDate
                    .TrnType = 3
                    ' The credit uses InWardFirst, where the debit used OutWardSecond, and its
                    ' voucher type is BIDDEPOSIT.
                    .CrDr = TransactionNatureEnum.InWardFirst
                    .Particulars = "New capital note from " & gAcNo
                    .SystemGenerated = 1
                    .OperatorID = OperatorId
                    .Supervisor = OperatorId
                    ' The deposit is funded with the discounted amount that was taken from the
                    ' bidder.
                    .Amount = gAmount
                    .VoucherTakenFrom = ModuleTypesEnum.OthersModule
                    .VoucherType = VoucherTypesEnum.BIDDEPOSIT
                    .Authorised = 1
                    .Status = 0
                    .Accounts.AcNo = gOpeningNo
                    .Accounts.BranchCode = mBranchCode
                    .EntryNode = CShort(EntryNode)
                    .EntryTime = Date.Now()
                    .AuthorisationNode = CShort(EntryNode)
                    .AuthorisationTime = .EntryTime
                    .ScrollID = gVoucherScrollno
                    .TDBatchNumber = gTDBatchNumber
                    'To insert new ac no that is Depost
                    With .Accounts.DepositMaster
                        .Acno = gOpeningNo
                        .Scheme = CShort(AcType)
                        .Status = 1
                        .BranchCode = mBranchCode
                        ' The deposit amount repeats the discounted amount set on the transaction
                        ' above.
                        .DepositAmount = ObjDailyTrans.Amount
                        .DepositDate = WorkingDate
                        .PeriodMonth = 0
                        .PeriodDays = CShort(Maturity)
                        .InterestRate = Math.Round(gRate, 2)
                        .IntFrequency = 0
                        .InterestPattern = 0
                        .InterestIndicator = 0
                        .ProvisionDate = .DateOfDeposit
                        .FDRprinted = 0
                        ' The maturity distribution string is built from the bidder's account
                        ' number followed by "^100|", and the interest distribution is left empty.
                        ObjDailyTrans.TDMatDistributionStr = gAcNo & "^100|"
                        ObjDailyTrans.TDIntDistributionStr = ""
                        ' PeriodMonth is always 0 here, so the days branch applies. For example,
                        ' with PeriodDays 180 the maturity falls 180 days after DepositDate.
                        If .PeriodMonth > 0 Then
                            .MaturityDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, .PeriodMonth, CDate(.DepositDate))
                        ElseIf .PeriodDays > 0 Then
                            .MaturityDate = DateAdd(Microsoft.VisualBasic.DateInterval.Day, .PeriodDays, CDate(.DepositDate))
                        Else
                            .MaturityDate = .DepositDate
                        End If
                        ' Any maturity value that is not a valid date falls back to the deposit
                        ' date.
                        If IsDate(.MaturityDate) = False Then .MaturityDate = .DepositDate
                        .ProvisionDueDate = .MaturityDate
                        ' The deposit matures at the undiscounted allocated amount, so the gap
                        ' between this and DepositAmount is the InterestAmount from SelectBids.
                        .MaturityAmount = gMatureAmount
                        .InterestPayment = 1
                    End With
                    ' An invalid credit adds its message and leaves the bid row untouched.
                    If .IsValid() = True Then
                        EnumDataUpdate = DataUpdateEnum.Insert
                        If .InsertUpdateRecord(EnumDataUpdate) = False Then
                            ErrorStr &= .ErrorStr & "|"
                        Else
                            ' Finds the bid row this allocation came from by its Auto key. One bid
                            ' row can receive two allocations, one for each rate leg.
                            Dim drSelect() As DataRow = dtAllBids.Select("Auto=" & dr.Item("Auto"))
                            If drSelect IsNot Nothing AndAlso drSelect.Length > 0 Then
                                ' Only the first successful allocation for a bid sets RecDate, so
                                ' a second leg does not overwrite it.
                                If drSelect(0).IsNull("RecDate") = True Then
                                    drSelect(0).Item("RecDate") = GetDateForDB(WorkingDate)
                                End If
                                ' RateType 1 fills the first set of final columns and any other
                                ' value fills the second; each records the allocated amount, the
                                ' rate and the new account number.
                                If dr.Item("RateType") = 1 Then
                                    drSelect(0).Item("FinalAmount1") = dr.Item("Amount")
                                    drSelect(0).Item("FinalRate1") = dr.Item("Rate")
                                    drSelect(0).Item("DepositAcNo1") = gOpeningNo
                                    drSelect(0).Item("DepositNo1") = 1
                                Else
                                    drSelect(0).Item("FinalAmount2") = dr.Item("Amount")
                                    drSelect(0).Item("FinalRate2") = dr.Item("Rate")
                                    drSelect(0).Item("DepositAcNo2") = gOpeningNo
                                    drSelect(0).Item("DepositNo2") = 1
                                End If
                            End If
                        End If
                    Else
                        ErrorStr &= .ErrorStr & "|"
                    End If
                End With
            Next
            ' Saves every bid row in one call, including rows that were never allocated.
            BidObj.InsertUpdateRecord(dtAllBids)
            ObjDailyTrans = Nothing
            objAc = Nothing
            ObjAcTypeBr = Nothing

            ' The issue is marked expired only when no message was collected. The Update path of
            ' InsertUpdateRecord then logs the IsExpired change through RecordChanges.
            If ErrorStr.Length > 0 Then
                RetVal = False
            Else
                RetVal = True
                TCapitalNoteIssue.IsExpired = 1
                TCapitalNoteIssue.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            TCapitalNoteIssue = Nothing
        Catch insException As Exception
            RetVal = False
            Throw LANVOVEXError(insException, "GenerateCapitalNoteBidds", gModuleName)
        End Try
        Return RetVal

    End Function


    ''' <summary>
    ''' Loads the record with the given Auto id into rsMain and the properties. When no row is found
    ''' nothing is returned, so the result is the Boolean default, False, while rsMain keeps the
    ''' empty table.
    ''' </summary>
    Public Function GetRecord(ByRef PAutoId As Integer) As Boolean
        Dim rsGet As dCapitalNoteIssue
        Try
            rsGet = New dCapitalNoteIssue
            rsMain = rsGet.GetRecord(PAutoId, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()

                rsGet = Nothing
                Return True
            End If
        Catch insException As Exception
            Throw LANVOVEXError(insException, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists the issues for one account type as of the head office working date, with the filtering
    ''' done by the data layer.
    ''' </summary>
    Public Function GetCapitalNotes(ByVal AcType As Integer) As DataTable
        Try
            Dim rsGet As dCapitalNoteIssue
            Dim gWorkingDate As Object = gWorkingDateOfHO()


            rsGet = New dCapitalNoteIssue
            GetCapitalNotes = rsGet.GetCapitalNotes(AcType, gWorkingDate)

            rsGet = Nothing
        Catch insException As Exception
            Throw LANVOVEXError(insException, "GetCapitalNotes", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as the overload above but without the account type filter, still passing the head
    ''' office working date.
    ''' </summary>
    Public Function GetCapitalNotes() As DataTable
        Try
            Dim rsGet As dCapitalNoteIssue
            Dim gWorkingDate As Object = gWorkingDateOfHO()


            rsGet = New dCapitalNoteIssue
            GetCapitalNotes = rsGet.GetCapitalNotes(gWorkingDate)

            rsGet = Nothing
        Catch insException As Exception
            Throw LANVOVEXError(insException, "GetCapitalNotes", gModuleName)
        End Try
    End Function

End Class
