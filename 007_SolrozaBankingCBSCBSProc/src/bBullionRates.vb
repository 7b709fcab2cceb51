''' <summary>
''' Loads, edits and saves one bullion rate row, keyed by bullion type and rate date, through the
''' CBSData.dBullionRates data object. GetRecord or GetRecordForDayBegin put the returned table in
''' rsMain and copy its first row into the properties. Callers then change the properties and call
''' InsertUpdateRecord. For an update, RecordChanges compares the properties with the
''' still-unchanged loaded row and writes one change-history entry per differing column under a
''' single batch ID; FillRs then copies the properties over that row and the table goes back to the
''' data object. For an insert, a new row is appended and one authorized history entry is written
''' after saving.
''' </summary>
Public Class bBullionRates
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError together with the failing method's name whenever an exception is
    ''' wrapped and rethrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBullionRates"
    ''' <summary>
    ''' Table last returned by the data object. Its first row is the one both Fill methods and
    ''' RecordChanges use. During an update it still holds the old values until FillRs runs.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Set to the Trn0551 business message when a lookup returns no table or no rows; a later
    ''' successful lookup does not clear it.
    ''' </summary>
    Public ErrorStr As String

    Private mobjData As New CBSData.dBullionRates

    Private ReadOnly Property objData() As CBSData.dBullionRates
        Get
            Return mobjData
        End Get
    End Property

    Private mvarBullionType As Short 'local copy
    ''' <summary>
    ''' Declared as Object rather than Date so it can hold DBNull, which RecordChanges assigns when
    ''' the date is empty.
    ''' </summary>
    Private mvarRateDate As Object 'local copy
    Private mvarRate As Decimal 'local copy
    ''' <summary>
    ''' Declared as Object so that a null EntryTime column can be kept as Nothing.
    ''' </summary>
    Private mvarEntryTime As Object 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarCurrencyCode As String 'local copy
    Private mvarBooleanCategory As Short 'local copy
    Private mvarMargin As Decimal 'local copy
    ''' <summary>
    ''' Drawn once per RecordChanges call, so every field change from one update shares the same
    ''' batch number.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges when any compared column differs from the loaded row.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Operator, node and branch written onto change-history entries. A branch of 0 is replaced by
    ''' 9999 before it is used.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer


    Public Property BullionType() As Short
        Get
            BullionType = mvarBullionType
        End Get
        Set(ByVal value As Short)
            mvarBullionType = value
        End Set
    End Property

    Public Property RateDate() As Object
        Get
            RateDate = mvarRateDate
        End Get
        Set(ByVal value As Object)
            mvarRateDate = value
        End Set
    End Property

    Public Property Rate() As Decimal
        Get
            Rate = mvarRate
        End Get
        Set(ByVal value As Decimal)
            mvarRate = value
        End Set
    End Property


    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value As Object)
            mvarEntryTime = value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property BooleanCategory() As Short
        Get
            BooleanCategory = mvarBooleanCategory
        End Get
        Set(ByVal value As Short)
            mvarBooleanCategory = value
        End Set
    End Property

    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal value As Decimal)
            mvarMargin = value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            ' Does nothing when no table or row is loaded, so the properties keep whatever values
            ' they already had.
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            ' Only the first row is copied, even if the data object returned several.
            FillProperties(rsMain.Rows(0))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' BullionType, RateDate and Rate are converted without a null check, so a DBNull in any of
    ''' them throws and is rethrown through LANVOVEXError. The other columns default to Nothing or 0.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            BullionType = CShort(dr("BullionType"))


            RateDate = CDate(dr("RateDate"))


            Rate = CDec(dr("Rate"))


            If dr.IsNull("EntryTime") Then
                EntryTime = Nothing
            Else
                EntryTime = CDate(dr("EntryTime"))
            End If


            If dr.IsNull("EntryOpr") Then
                EntryOpr = 0
            Else
                EntryOpr = CInt(dr("EntryOpr"))
            End If


            If dr.IsNull("EntryNode") Then
                EntryNode = 0
            Else
                EntryNode = CInt(dr("EntryNode"))
            End If


            ' A DBNull currency becomes an empty string through ToString. Otherwise the code is
            ' trimmed and uppercased, so a stored " usd" loads as "USD".
            CurrencyCode = dr("CurrencyCode").ToString.Trim.ToUpper


            If dr.IsNull("BooleanCategory") Then
                BooleanCategory = 0
            Else
                BooleanCategory = CShort(dr("BooleanCategory"))
            End If
            If dr.IsNull("Margin") Then
                Margin = 0
            Else
                Margin = CDec(dr("Margin"))
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    Private Sub FillRs()
        Try
            ' With no loaded row there is nothing to write into. InsertUpdateRecord therefore
            ' appends a row before calling this for inserts.
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            dr("BullionType") = BullionType
            dr("RateDate") = RateDate
            dr("Rate") = Rate


            ' EntryTime is converted through GetDateForDB rather than stored directly, because it
            ' may be Nothing.
            dr("EntryTime") = GetDateForDB(EntryTime)
            dr("EntryOpr") = EntryOpr
            dr("EntryNode") = EntryNode
            ' The currency column is written from CurrencyCode, and falls back to USD when it is empty.
            ' RecordChanges also compares CurrencyCode with the loaded value.
            dr("CurrencyCode") = If(String.IsNullOrEmpty(CurrencyCode), "USD", CurrencyCode)
            dr("BooleanCategory") = BooleanCategory
            dr("Margin") = Margin


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a row was found and copied into the properties. Otherwise it returns
    ''' False with ErrorStr set. pForSecurity switches to GetRecordForSec, which also takes
    ''' pBullionCategory; on the normal path the category is ignored. Data-layer exceptions are
    ''' rethrown, not turned into False.
    ''' </summary>
    Public Function GetRecord(ByVal pBullionType As Short, ByVal pRateDate As Date, Optional ByVal pForSecurity As Boolean = False, Optional ByVal pBullionCategory As Short = 0) As Boolean
        Dim bytData As Boolean
        Try
            If pForSecurity = True Then
                rsMain = objData.GetRecordForSec(pBullionType, pRateDate, pBullionCategory)
            Else
                rsMain = objData.GetRecord(pBullionType, pRateDate)
            End If
            If IsNothing(rsMain) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            bytData = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        GetRecord = bytData
    End Function

    ''' <summary>
    ''' Same result contract as GetRecord, but the data object picks the row from the bullion type
    ''' alone, with no date.
    ''' </summary>
    Public Function GetRecordForDayBegin(ByVal pBullionType As Short) As Boolean
        Dim bytData As Boolean
        Try

            rsMain = objData.GetRecordForDayBegin(pBullionType)
            If IsNothing(rsMain) Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            bytData = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDayBegin", gModuleName)
        End Try
        GetRecordForDayBegin = bytData
    End Function

    ''' <summary>
    ''' Saves the current properties and returns the data object's result. For Update, rsMain must
    ''' still hold the row loaded by GetRecord, because RecordChanges reads its old values from
    ''' there.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain with key 0 and Date.MinValue, so the row added next takes its
                ' columns from the table the data object returns. This can also leave ErrorStr
                ' set.
                GetRecord(0, Date.MinValue, False, 0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' Must run before FillRs. After FillRs the loaded row already holds the new values, so
            ' no difference would be found.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then RecordChanges()

            FillRs()

            ' Sends the whole table, including the row just filled, to the data object for saving.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ' One entry covers the whole insert and carries bullion type, category and rate
                ' date. For example, type 2 with category 1 gives the text "New BullionType
                ' Category Date2 1 " followed by the date.
                ADDChangeHistory(CorrectedBranchCode, "BullionRates", "BullionType", BullionType, "New BullionType Category Date" & BullionType & " " & BooleanCategory & " " & RateDate, BullionType, 0, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, BullionType, BooleanCategory, RateDate, Nothing, 0)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Compares each property with the matching column of rsMain row 0 and adds an authorized
    ''' change-history entry for every one that differs. It is public, so any call also draws a
    ''' batch number, even when nothing has changed.
    ''' </summary>
    Public Sub RecordChanges()
        Dim pBatchDate As Object
        Try
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            ' The branch's working date becomes the batch date on every entry in this batch.
            pBatchDate = FetchWorkingDate(CorrectedBranchCode)
            'Get Batch ID for All the Updates
            iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Dim ChangeBook As New bChangeHistory
            If GetIntegerValue(rsMain.Rows(0)("BullionType")) <> BullionType Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "BullionType", GetIntegerValue(rsMain.Rows(0)("BullionType")), "Old BullionType : " & GetIntegerValue(rsMain.Rows(0)("BullionType")), BullionType, "New BullionType: " & BullionType, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If

            ' When both dates are present they are compared as dates, so values of different
            ' stored types that give the same instant count as equal.
            If Not IsDateNull(rsMain.Rows(0)("RateDate")) AndAlso Not IsDateNull(RateDate) Then
                If CDate(rsMain.Rows(0)("RateDate")) = CDate(RateDate) Then
                Else
                    bDataChanged = True
                    ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "RateDate", rsMain.Rows(0)("RateDate"), "Old RateDate : " & rsMain.Rows(0)("RateDate"), RateDate, "New RateDate : " & RateDate, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
                End If
            Else
                ' Here at least one side is empty. An empty RateDate is replaced by DBNull, which
                ' changes the property itself. A stored DBNull then equals it and nothing is
                ' logged; a date on only one side is logged.
                If IsDateNull(RateDate) Then
                    RateDate = System.DBNull.Value
                End If
                If rsMain.Rows(0)("RateDate").Equals(RateDate) Then
                Else
                    bDataChanged = True
                    ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "RateDate", rsMain.Rows(0)("RateDate"), "Old RateDate : " & rsMain.Rows(0)("RateDate"), RateDate, "New RateDate : " & RateDate, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
                End If
            End If
            ' Stored values pass through GetDecimalValue, and GetIntegerValue elsewhere, before
            ' being compared with the typed property.
            If GetDecimalValue(rsMain.Rows(0)("Rate")) <> Rate Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "Rate", GetDecimalValue(rsMain.Rows(0)("Rate")), "Old Rate : " & GetDecimalValue(rsMain.Rows(0)("Rate")), Rate, "New Rate: " & Rate, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0)("EntryOpr")) <> EntryOpr Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "EntryOpr", GetIntegerValue(rsMain.Rows(0)("EntryOpr")), "Old EntryOpr : " & GetIntegerValue(rsMain.Rows(0)("EntryOpr")), EntryOpr, "New EntryOpr: " & EntryOpr, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0)("EntryNode")) <> EntryNode Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "EntryNode", GetIntegerValue(rsMain.Rows(0)("EntryNode")), "Old EntryNode : " & GetIntegerValue(rsMain.Rows(0)("EntryNode")), EntryNode, "New EntryNode: " & EntryNode, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If
            ' CurrencyCode & "" turns Nothing into an empty string. Both sides are trimmed, but
            ' the comparison is case-sensitive.
            If rsMain.Rows(0)("CurrencyCode").ToString.Trim <> (CurrencyCode & "").Trim Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "CurrencyCode", rsMain.Rows(0)("CurrencyCode").ToString.Trim, "Old CurrencyCode : " & rsMain.Rows(0)("CurrencyCode").ToString.Trim, (CurrencyCode & "").Trim, "New CurrencyCode: " & (CurrencyCode & "").Trim, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If
            ' The stored category is read as an integer and compared with the Short property after
            ' widening.
            If GetIntegerValue(rsMain.Rows(0)("BooleanCategory")) <> BooleanCategory Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "BooleanCategory", GetIntegerValue(rsMain.Rows(0)("BooleanCategory")), "Old BooleanCategory : " & GetIntegerValue(rsMain.Rows(0)("BooleanCategory")), BooleanCategory, "New BooleanCategory: " & BooleanCategory, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If
            ' Margin is logged on the same terms as Rate, so a stored 1.50 against a property of
            ' 1.5 counts as equal as decimals.
            If GetDecimalValue(rsMain.Rows(0)("Margin")) <> Margin Then
                bDataChanged = True
                ChangeBook.AddChanges(CorrectedBranchCode, iBatchID, "BullionRates", "Margin", GetDecimalValue(rsMain.Rows(0)("Margin")), "Old Margin : " & GetDecimalValue(rsMain.Rows(0)("Margin")), Margin, "New Margin: " & Margin, BullionType, 0, pBatchDate, CorrectedOpr, CorrectedOpr, Enums.EnumClass.ChangeAuth.Authorized, CorrectedNode, RateDate, BullionType, BooleanCategory, Nothing, Nothing)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
