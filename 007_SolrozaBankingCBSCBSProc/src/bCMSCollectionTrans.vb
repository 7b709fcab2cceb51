' Keeps one entry's fields in properties, loading them from and writing them to the first row of a
' DataTable supplied by a dCMSCollectionTrans data object, and checks, saves, passes or rejects
' whole batches of entries against their bCMSDailyCollection header. FillProperties and FillRs
' convert between that row and the properties: on load, DBNull becomes zero, False or an empty
' string; on save, zero, negative or blank values become DBNull. A batch first goes through
' SaveBatch, which calls ValidateBatch and then compares the header's voucher count and amount
' with the entry totals. It later goes through PassRejectBatch, which on a pass posts each entry
' through a generator for its transaction type, stamps every row as authorised and updates the
' header's status for that type. When a method declines an action it returns False and leaves a
' resource message in ErrorStr; exceptions are rethrown through LANVOVEXError with the method
' name.
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Each instance owns its own rsMain and data object. The single-record methods always act on
''' whatever table the last GetRecord or InsertUpdateRecord left in rsMain, so reusing one instance
''' for several entries needs a fresh GetRecord between them.
''' </summary>
Public Class bCMSCollectionTrans
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError, so every rethrown exception names this class and
    ''' the method it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCMSCollectionTrans"

    ''' <summary>
    ''' Holds the table from the last GetRecord call. FillProperties, FillRs and InsertUpdateRecord
    ''' all work on its first row. It stays Nothing until GetRecord or InsertUpdateRecord assigns
    ''' it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Receives a resource message whenever a method returns False. The cash and transfer
    ''' generators append to it across rows. Nothing in this class clears it between calls.
    ''' </summary>
    Public ErrorStr As String

    ' Data Class object

    Private _objData As New Solroza.Banking.CBS.CBSData.dCMSCollectionTrans()

    ''' <summary>
    ''' One data object is created with the instance and serves every call, so all database access
    ''' in this class goes through the same dCMSCollectionTrans.
    ''' </summary>
    Private ReadOnly Property objData() As Solroza.Banking.CBS.CBSData.dCMSCollectionTrans
        Get
            Return _objData
        End Get
    End Property

    ' Properties

    Private mvarAutoNo As Integer
    ''' <summary>
    ''' FillProperties sets TrnDate with CDate. ChequeDate, EntryTime and AuthoTime, also typed
    ''' Object, take whatever GetDateFromDB returns, so callers should not assume a Date is stored
    ''' in them.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarBatchId As Integer
    Private mvarCollAgentCode As Integer
    Private mvarTrnType As Short
    Private mvarCrDR As Short
    Private mvarAcNo As Long
    Private mvarAmount As Decimal
    Private mvarChequeNo As Integer
    Private mvarChequeDate As Object
    Private mvarClgType As Short
    Private mvarBankCode As Short
    Private mvarClgBranch As Integer
    Private mvarParticulars As String
    Private mvarDrawerName As String
    Private mvarRefNo As Integer
    Private mvarDealerNo As Integer
    Private mvarReceiptPrint As Boolean
    Private mvarSMSAlert As Boolean
    Private mvarEMail As Boolean
    Private mvarTrfAcNo As Long
    Private mvarOPR As Integer
    Private mvarSPR As Integer
    Private mvarAuthorised As Short
    Private mvarEntryTime As Object
    Private mvarEntryNode As Short
    Private mvarStatus As Short
    Private mvarAuthoNode As Integer
    Private mvarAuthoTime As Object
    Private mvarDailyAuto As Integer

    ''' <summary>
    ''' Neither FillProperties nor FillRs maps this property, so it keeps whatever the caller set.
    ''' GetRecord and Delete take the key as a parameter instead.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarBatchId = Value
        End Set
    End Property

    Public Property CollAgentCode() As Integer
        Get
            CollAgentCode = mvarCollAgentCode
        End Get
        Set(ByVal Value As Integer)
            mvarCollAgentCode = Value
        End Set
    End Property

    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property

    Public Property CrDR() As Short
        Get
            CrDR = mvarCrDR
        End Get
        Set(ByVal Value As Short)
            mvarCrDR = Value
        End Set
    End Property

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNo = Value
        End Set
    End Property

    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Integer over a Short field, so setting a value outside -32768 to 32767 raises an
    ''' overflow exception. BankCode below behaves the same way.
    ''' </summary>
    Public Property ClgType() As Integer
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal Value As Integer)
            mvarClgType = Value
        End Set
    End Property

    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    Public Property ClgBranch() As Integer
        Get
            ClgBranch = mvarClgBranch
        End Get
        Set(ByVal Value As Integer)
            mvarClgBranch = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property DrawerName() As String
        Get
            DrawerName = mvarDrawerName
        End Get
        Set(ByVal Value As String)
            mvarDrawerName = Value
        End Set
    End Property

    Public Property RefNo() As Integer
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As Integer)
            mvarRefNo = Value
        End Set
    End Property

    Public Property DealerNo() As Integer
        Get
            DealerNo = mvarDealerNo
        End Get
        Set(ByVal Value As Integer)
            mvarDealerNo = Value
        End Set
    End Property

    ''' <summary>
    ''' FillRs stores this flag as 1 or 0. The cash and transfer generators turn it into a printed
    ''' or not-printed advice.
    ''' </summary>
    Public Property ReceiptPrint() As Boolean
        Get
            ReceiptPrint = mvarReceiptPrint
        End Get
        Set(ByVal Value As Boolean)
            mvarReceiptPrint = Value
        End Set
    End Property

    Public Property SMSAlert() As Boolean
        Get
            SMSAlert = mvarSMSAlert
        End Get
        Set(ByVal Value As Boolean)
            mvarSMSAlert = Value
        End Set
    End Property

    Public Property EMail() As Boolean
        Get
            EMail = mvarEMail
        End Get
        Set(ByVal Value As Boolean)
            mvarEMail = Value
        End Set
    End Property

    ''' <summary>
    ''' GenerateTransferTransactions reads this column as the account for the credit leg of a
    ''' transfer entry.
    ''' </summary>
    Public Property TrfAcNo() As Long
        Get
            TrfAcNo = mvarTrfAcNo
        End Get
        Set(ByVal Value As Long)
            mvarTrfAcNo = Value
        End Set
    End Property

    Public Property OPR() As Integer
        Get
            OPR = mvarOPR
        End Get
        Set(ByVal Value As Integer)
            mvarOPR = Value
        End Set
    End Property

    Public Property SPR() As Integer
        Get
            SPR = mvarSPR
        End Get
        Set(ByVal Value As Integer)
            mvarSPR = Value
        End Set
    End Property

    ''' <summary>
    ''' PassRejectBatch sets 1 on every row of the batch it handles. FillRs saves a value of 0 as
    ''' DBNull.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Rows of a batch rejected by PassRejectBatch get 9. InsertUpdateRecord forces 0 on insert,
    ''' which FillRs writes as DBNull.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthoTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the transaction number that a generator wrote back after posting this entry. The
    ''' column stays DBNull for an entry that was never posted.
    ''' </summary>
    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads from the first row only. A missing or empty table leaves every property as it was
    ''' instead of resetting it.
    ''' </summary>
    Private Sub FillProperties()

        Try

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            FillProperties(rsMain.Rows(0))

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Reads every column by name, so a table that lacks any of them raises an exception. Nullable
    ''' numeric columns come back as 0 and flags as False, while Particulars and DrawerName go
    ''' through DBNull.ToString and so become an empty string when null.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)

        Try

            If IsNothing(dr) Then Exit Sub

            ' These eight columns are converted without a null check. A DBNull in any of them
            ' raises an exception, which is rethrown through LANVOVEXError.
            TrnDate = CDate(dr("TrnDate"))
            BranchCode = CInt(dr("BranchCode"))
            BatchId = CInt(dr("BatchId"))
            CollAgentCode = CInt(dr("CollAgentCode"))
            TrnType = CShort(dr("TrnType"))
            CrDR = CShort(dr("CrDR"))
            AcNo = CLng(dr("AcNo"))
            Amount = CDec(dr("Amount"))
            If dr.IsNull("ChequeNo") = True Then ChequeNo = 0 Else ChequeNo = CInt(dr("ChequeNo"))
            ChequeDate = GetDateFromDB(dr("ChequeDate"))
            If dr.IsNull("ClgType") = True Then ClgType = 0 Else ClgType = CShort(dr("ClgType"))
            If dr.IsNull("BankCode") = True Then BankCode = 0 Else BankCode = CInt(dr("BankCode"))
            If dr.IsNull("ClgBranch") = True Then ClgBranch = 0 Else ClgBranch = CInt(dr("ClgBranch"))
            Particulars = dr("Particulars").ToString
            DrawerName = dr("DrawerName").ToString
            If dr.IsNull("RefNo") = True Then RefNo = 0 Else RefNo = CInt(dr("RefNo"))
            If dr.IsNull("DealerNo") = True Then DealerNo = 0 Else DealerNo = CInt(dr("DealerNo"))
            ' Flag columns hold 1 or 0 as written by FillRs. CBool turns any nonzero number into
            ' True.
            If dr.IsNull("ReceiptPrint") = True Then ReceiptPrint = False Else ReceiptPrint = CBool(dr("ReceiptPrint"))
            If dr.IsNull("SMSAlert") = True Then SMSAlert = False Else SMSAlert = CBool(dr("SMSAlert"))
            If dr.IsNull("EMail") = True Then EMail = False Else EMail = CBool(dr("EMail"))
            If dr.IsNull("TrfAcNo") = True Then TrfAcNo = 0 Else TrfAcNo = CLng(dr("TrfAcNo"))
            If dr.IsNull("OPR") = True Then OPR = 0 Else OPR = CInt(dr("OPR"))
            If dr.IsNull("SPR") = True Then SPR = 0 Else SPR = CInt(dr("SPR"))
            If dr.IsNull("Authorised") = True Then Authorised = 0 Else Authorised = CShort(dr("Authorised"))
            EntryTime = GetDateFromDB(dr("EntryTime"))
            If dr.IsNull("EntryNode") = True Then EntryNode = 0 Else EntryNode = CShort(dr("EntryNode"))
            If dr.IsNull("Status") = True Then Status = 0 Else Status = CShort(dr("Status"))
            If dr.IsNull("AuthoNode") = True Then AuthoNode = 0 Else AuthoNode = CInt(dr("AuthoNode"))
            AuthoTime = GetDateFromDB(dr("AuthoTime"))
            If dr.IsNull("DailyAuto") = True Then DailyAuto = 0 Else DailyAuto = CInt(dr("DailyAuto"))

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Writes into the first row only and does nothing when there is no table or no row. This is
    ''' why InsertUpdateRecord adds a row before calling it on insert.
    ''' </summary>
    Private Sub FillRs()

        Try

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Reverses FillProperties(DataRow). Optional numeric values of zero or below are stored as
    ''' DBNull, so a round trip turns ChequeNo -5 into DBNull and then into 0. The eight required
    ''' columns are written exactly as held.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)

        Try

            If IsNothing(dr) Then Exit Sub

            ' Date columns are converted through GetDateForDB rather than by the zero test used
            ' for the numeric fields.
            dr("TrnDate") = GetDateForDB(TrnDate)
            dr("BranchCode") = BranchCode
            dr("BatchId") = BatchId
            dr("CollAgentCode") = CollAgentCode
            dr("TrnType") = TrnType
            dr("CrDR") = CrDR
            dr("AcNo") = AcNo
            dr("Amount") = Amount
            If ChequeNo <= 0 Then dr("ChequeNo") = DBNull.Value Else dr("ChequeNo") = ChequeNo
            dr("ChequeDate") = GetDateForDB(ChequeDate)
            If ClgType <= 0 Then dr("ClgType") = DBNull.Value Else dr("ClgType") = ClgType
            If BankCode <= 0 Then dr("BankCode") = DBNull.Value Else dr("BankCode") = BankCode
            If ClgBranch <= 0 Then dr("ClgBranch") = DBNull.Value Else dr("ClgBranch") = ClgBranch
            ' Trim is used only for the blank test, so a non-blank value is stored untrimmed. For
            ' example, " abc " keeps its spaces, while a string of spaces becomes DBNull.
            If IsNothing(Particulars) OrElse Particulars.Trim.Length = 0 Then dr("Particulars") = DBNull.Value Else dr("Particulars") = Particulars
            If IsNothing(DrawerName) OrElse DrawerName.Trim.Length = 0 Then dr("DrawerName") = DBNull.Value Else dr("DrawerName") = DrawerName
            If RefNo <= 0 Then dr("RefNo") = DBNull.Value Else dr("RefNo") = RefNo
            If DealerNo <= 0 Then dr("DealerNo") = DBNull.Value Else dr("DealerNo") = DealerNo
            ' Flags are always written as 1 or 0 and never as DBNull, unlike the numeric fields
            ' around them.
            If ReceiptPrint = True Then dr("ReceiptPrint") = 1 Else dr("ReceiptPrint") = 0
            If SMSAlert = True Then dr("SMSAlert") = 1 Else dr("SMSAlert") = 0
            If EMail = True Then dr("EMail") = 1 Else dr("EMail") = 0
            If TrfAcNo <= 0 Then dr("TrfAcNo") = DBNull.Value Else dr("TrfAcNo") = TrfAcNo
            If OPR <= 0 Then dr("OPR") = DBNull.Value Else dr("OPR") = OPR
            If SPR <= 0 Then dr("SPR") = DBNull.Value Else dr("SPR") = SPR
            ' An Authorised or Status of 0 is stored as DBNull. A newly inserted entry therefore
            ' has nulls in both columns, which FillProperties reads back as 0.
            If Authorised <= 0 Then dr("Authorised") = DBNull.Value Else dr("Authorised") = Authorised
            dr("EntryTime") = GetDateForDB(EntryTime)
            If EntryNode <= 0 Then dr("EntryNode") = DBNull.Value Else dr("EntryNode") = EntryNode
            If Status <= 0 Then dr("Status") = DBNull.Value Else dr("Status") = Status
            If AuthoNode <= 0 Then dr("AuthoNode") = DBNull.Value Else dr("AuthoNode") = AuthoNode
            dr("AuthoTime") = GetDateForDB(AuthoTime)
            If DailyAuto <= 0 Then dr("DailyAuto") = DBNull.Value Else dr("DailyAuto") = DailyAuto

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pAutoNo. With no row it sets ErrorStr to
    ''' the Trn0551 message and returns False without touching the properties; otherwise it reloads
    ''' the properties from the first row.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean

        Try

            rsMain = objData.GetRecord(pAutoNo)

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If

            FillProperties()

            Return True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' On insert it builds a new row. On update it writes the properties back into the row a
    ''' previous GetRecord left in rsMain, so an update with no loaded record passes the data layer
    ''' a table with no rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean

        Dim lRetValue As Boolean

        Try

            ' Makes sure FillRs and the data call always receive a table, even when GetRecord was
            ' never called.
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = DataUpdateEnum.Insert Then

                ' The result is not checked. This call reloads rsMain from the data layer for key
                ' 0 so the new row gets the table's columns, and when no row comes back GetRecord
                ' also sets ErrorStr. Because FillRs writes to Rows(0), the added row is the one
                ' filled only when this call returns no rows.
                Call GetRecord(0)

                rsMain.Rows.Add(rsMain.NewRow)

                ' GetRecord(0) leaves the other properties untouched when it finds nothing.
                ' Setting these two afterwards means a new entry always starts with both at 0,
                ' whatever the caller supplied.
                Authorised = 0
                Status = 0

            End If

            Call FillRs()

            lRetValue = objData.InsertUpdateRecord(rsMain)

            ' After a successful save the properties are reloaded from the saved row, picking up
            ' any values the data layer placed in it.
            If lRetValue Then Call FillProperties()

            Return lRetValue

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Returns the entries for one batch, type and branch straight from the data layer.
    ''' PassRejectBatch edits and saves this same table.
    ''' </summary>
    Public Function GetList(ByVal pBatchID As Long, ByVal pTrnType As Short, ByVal pBranchCode As Integer) As DataTable

        GetList = Nothing

        Try

            GetList = objData.GetList(pBatchID, pTrnType, pBranchCode)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Hands the key to the data layer and returns its result. No batch-status check is made before
    ''' deleting.
    ''' </summary>
    Public Function Delete(ByVal pAutoNo As Long) As Boolean

        Delete = False

        Try

            Delete = objData.Delete(pAutoNo)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "Delete", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' PassReject 1 passes the batch: its entries are posted and the header status for the type
    ''' becomes 2. Any other value rejects it: nothing is posted, rows get Status 9 and the header
    ''' status goes back to 0. Either way every entry is stamped authorised with the supervisor and
    ''' node, and a False return from the checks before the row loop leaves both rows and header
    ''' unchanged.
    ''' </summary>
    Public Function PassRejectBatch(ByVal PassReject As Short, ByVal pBatchID As Integer, ByVal pTrnType As Short, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pAuthoTime As Date) As Boolean

        Dim lRetValue As Boolean
        Dim objDailyColl As bCMSDailyCollection
        Dim lTrnList As DataTable
        Dim lStatus As Integer

        Try

            ' AndAlso binds tighter than OrElse. The test therefore rejects a type below Cash, or
            ' a type above TransactionByTransfer unless it is OCC, so OCC is accepted even though
            ' it lies outside that range.
            If pTrnType < BookingTrnTypeEnum.Cash OrElse pTrnType > BookingTrnTypeEnum.TransactionByTransfer AndAlso pTrnType <> BookingTrnTypeEnum.OCC Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0611")
                Return False
            End If

            objDailyColl = New bCMSDailyCollection

            ' The header record keyed by the batch id supplies the status checked next for the
            ' type and the branch used to fetch the entries.
            If Not objDailyColl.GetRecord(pBatchID) Then
                ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0612"), pBatchID)
                Return False
            End If

            ' Status 0 (Trn0618) and status 2 (Trn0615) both stop the run. A batch can be passed
            ' or rejected only while its type's status is some other value, such as 1, the value
            ' SaveBatch hands to UpdateStatusForBatch.
            Select Case pTrnType

                Case BookingTrnTypeEnum.Cash

                    If objDailyColl.CashStatus = 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0618"), pBatchID)
                        Return False
                    ElseIf objDailyColl.CashStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

                Case BookingTrnTypeEnum.Clearing

                    If objDailyColl.ClgStatus = 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0618"), pBatchID)
                        Return False
                    ElseIf objDailyColl.ClgStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

                Case BookingTrnTypeEnum.TransactionByTransfer

                    If objDailyColl.TrfStatus = 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0618"), pBatchID)
                        Return False
                    ElseIf objDailyColl.TrfStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

                Case BookingTrnTypeEnum.OCC

                    If objDailyColl.OCCStatus = 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0618"), pBatchID)
                        Return False
                    ElseIf objDailyColl.OCCStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

            End Select

            lRetValue = True

            ' Uses the branch recorded on the header rather than one supplied by the caller, so
            ' the list matches the batch as recorded.
            lTrnList = GetList(pBatchID, pTrnType, objDailyColl.BranchCode)

            ' Only a pass posts anything. Each generator writes the posted transaction number into
            ' the row's DailyAuto, and the rows are saved below.
            If PassReject = 1 Then

                Select Case pTrnType

                    Case BookingTrnTypeEnum.Cash

                        lRetValue = GenerateCashTransactions(lTrnList, objDailyColl, pSpr, pAuthoNode, pAuthoTime)

                    Case BookingTrnTypeEnum.Clearing

                        lRetValue = GenerateClearingTransactions(lTrnList, objDailyColl, pSpr, pAuthoNode, pAuthoTime)

                    Case BookingTrnTypeEnum.TransactionByTransfer

                        lRetValue = GenerateTransferTransactions(lTrnList, objDailyColl, pSpr, pAuthoNode, pAuthoTime)

                    Case BookingTrnTypeEnum.OCC

                        lRetValue = GenerateOCCTransactions(lTrnList, objDailyColl)

                End Select

            End If

            ' The cash, clearing and transfer generators return True even when individual rows
            ' fail. Rows that could not be posted are therefore still stamped here, and their
            ' messages remain in ErrorStr.
            If lRetValue Then

                For Each R As DataRow In lTrnList.Rows
                    ' Spr carries the same supervisor id that the generators received as pSpr.
                    R("Spr") = pSpr
                    ' Status 9 marks the entries of a rejected batch. Passed entries keep the
                    ' Status they already had.
                    If PassReject <> 1 Then R("Status") = 9
                    R("Authorised") = 1
                    R("AuthoNode") = pAuthoNode
                    R("AuthoTime") = Now
                Next

                ' All rows go to the data layer in one call, and the header is updated only when
                ' that call succeeds.
                lRetValue = objData.InsertUpdateRecord(lTrnList)

                If lRetValue Then

                    ' For example, passing a cash batch sets CashStatus to 2, so ValidateBatch and
                    ' any later PassRejectBatch both refuse it. Rejecting it sets 0, which
                    ' ValidateBatch accepts again but PassRejectBatch refuses.
                    If PassReject = 1 Then
                        lStatus = 2
                    Else
                        lStatus = 0
                    End If

                    Select Case pTrnType

                        Case BookingTrnTypeEnum.Cash
                            objDailyColl.CashStatus = CShort(lStatus)
                        Case BookingTrnTypeEnum.Clearing
                            objDailyColl.ClgStatus = CShort(lStatus)
                        Case BookingTrnTypeEnum.TransactionByTransfer
                            objDailyColl.TrfStatus = CShort(lStatus)
                        Case BookingTrnTypeEnum.OCC
                            objDailyColl.OCCStatus = CShort(lStatus)
                    End Select

                    ' The header is saved after the entries. A failure here returns False even
                    ' though the entries are already stamped and saved.
                    lRetValue = objDailyColl.InsertUpdateRecord(DataUpdateEnum.Update)

                End If

            End If

            Return lRetValue

        Catch ex As Exception

            Throw LANVOVEXError(ex, "PassRejectBatch", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Checks that a batch may be saved: the type is in range, the header exists and is authorised,
    ''' the type has a positive voucher count and amount, and the type's status is neither 1 nor 2.
    ''' objCMSDailyColl is ByRef so the caller gets the loaded header back, and a new one is created
    ''' when Nothing is passed.
    ''' </summary>
    Public Function ValidateBatch(ByVal pBatchID As Integer, ByVal pTrnType As Integer, ByRef objCMSDailyColl As bCMSDailyCollection) As Boolean

        Try

            If pTrnType < BookingTrnTypeEnum.Cash OrElse pTrnType > BookingTrnTypeEnum.TransactionByTransfer AndAlso pTrnType <> BookingTrnTypeEnum.OCC Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0611")
                Return False
            End If

            If IsNothing(objCMSDailyColl) Then objCMSDailyColl = New bCMSDailyCollection

            If Not objCMSDailyColl.GetRecord(pBatchID) Then
                ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0612"), pBatchID)
                Return False
            End If

            ' An Authorised value of 0 on the header blocks saving every type in the batch, before
            ' any per-type check runs.
            If objCMSDailyColl.Authorised = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0613")
                Return False
            End If

            Select Case pTrnType

                Case BookingTrnTypeEnum.Cash

                    ' Both the count and the amount must be above zero. For example, 3 vouchers
                    ' with an amount of 0 fails with Trn0619.
                    If objCMSDailyColl.CashVouchers <= 0 OrElse objCMSDailyColl.CashAmount <= 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0619"), pBatchID)
                        Return False
                    End If

                    If objCMSDailyColl.CashStatus = 1 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0614"), pBatchID)
                        Return False
                    ElseIf objCMSDailyColl.CashStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

                Case BookingTrnTypeEnum.Clearing

                    If objCMSDailyColl.ClgVouchers <= 0 OrElse objCMSDailyColl.ClgAmount <= 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0620"), pBatchID)
                        Return False
                    End If

                    If objCMSDailyColl.ClgStatus = 1 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0614"), pBatchID)
                        Return False
                    ElseIf objCMSDailyColl.ClgStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

                Case BookingTrnTypeEnum.TransactionByTransfer

                    If objCMSDailyColl.TrfVouchers <= 0 OrElse objCMSDailyColl.TrfAmount <= 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0621"), pBatchID)
                        Return False
                    End If

                    If objCMSDailyColl.TrfStatus = 1 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0614"), pBatchID)
                        Return False
                    ElseIf objCMSDailyColl.TrfStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

                Case BookingTrnTypeEnum.OCC

                    If objCMSDailyColl.OCCVouchers <= 0 OrElse objCMSDailyColl.OCCAmount <= 0 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0622"), pBatchID)
                        Return False
                    End If

                    If objCMSDailyColl.OCCStatus = 1 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0614"), pBatchID)
                        Return False
                    ElseIf objCMSDailyColl.OCCStatus = 2 Then
                        ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0615"), pBatchID)
                        Return False
                    End If

            End Select

            Return True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "ValidateBatch", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Confirms that the entries for a batch and type add up to the header's totals, then passes
    ''' status 1 to UpdateStatusForBatch. Any mismatch returns False, with the header's expected
    ''' figure in ErrorStr.
    ''' </summary>
    Public Function SaveBatch(ByVal pBatchID As Integer, ByVal pTrnType As Integer) As Boolean

        SaveBatch = False

        Dim lTrnAmount As Decimal
        Dim lTrnVouchers As Integer
        Dim lTotalVouchers As Integer = 0
        Dim objCMSDailyColl As bCMSDailyCollection
        Dim pTotalAmount As Decimal = 0

        Try

            objCMSDailyColl = New bCMSDailyCollection

            ' ValidateBatch loads the header into objCMSDailyColl, and its per-type counts and
            ' amounts are used below.
            If Not ValidateBatch(pBatchID, pTrnType, objCMSDailyColl) Then
                Return False
            End If

            ' lTotalVouchers and pTotalAmount start at 0 and change only through this call. They
            ' then stand for the entries' voucher count and amount in the comparisons below.
            Call objData.GetTotalVouchersAndTotalAmount(pBatchID, pTrnType, lTotalVouchers, pTotalAmount)

            Select Case pTrnType

                Case BookingTrnTypeEnum.Cash
                    lTrnVouchers = objCMSDailyColl.CashVouchers
                    lTrnAmount = objCMSDailyColl.CashAmount

                Case BookingTrnTypeEnum.Clearing
                    lTrnVouchers = objCMSDailyColl.ClgVouchers
                    lTrnAmount = objCMSDailyColl.ClgAmount

                Case BookingTrnTypeEnum.TransactionByTransfer
                    lTrnVouchers = objCMSDailyColl.TrfVouchers
                    lTrnAmount = objCMSDailyColl.TrfAmount

                Case BookingTrnTypeEnum.OCC
                    lTrnVouchers = objCMSDailyColl.OCCVouchers
                    lTrnAmount = objCMSDailyColl.OCCAmount

                Case Else
                    lTrnVouchers = 0
                    lTrnAmount = 0

            End Select

            ' For example, a header showing 5 vouchers against 4 counted entries fails with
            ' Trn0616, formatted with 5.
            If lTrnVouchers <> lTotalVouchers Then
                ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0616"), lTrnVouchers)
                Return False
            End If

            ' Both sides are rounded to 2 places with Decimal round-half-to-even before the
            ' comparison. So 1500.004 matches 1500.00 and 2.345 rounds to 2.34, while 1500.01
            ' against 1500.00 fails.
            If Math.Round(pTotalAmount, 2) <> Math.Round(lTrnAmount, 2) Then
                ErrorStr = String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0617"), lTrnAmount.ToString("0,00"))
                Return False
            End If

            ' Reached only when both the count and the amount agree. The result of the status
            ' update becomes the return value.
            SaveBatch = objData.UpdateStatusForBatch(pBatchID, pTrnType, 1)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "SaveBatch", gModuleName)

        Finally

            objCMSDailyColl = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Passes the branch to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer) As DataTable

        Try

            GetUnAuthorisedEntryList = objData.GetUnAuthorisedEntryList(pBranchCode)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Posts each cash entry through a bDailyTransactions object that is reused from row to row. An
    ''' empty or missing list counts as success. Failures on individual rows go into ErrorStr, and
    ''' the function still returns True.
    ''' </summary>
    Private Function GenerateCashTransactions(ByRef dt As DataTable, ByVal objCMSDailyColl As bCMSDailyCollection, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pAuthoTime As Date)
        Dim R As DataRow
        Dim lRetValue As Boolean = False

        Dim objTxn As bDailyTransactions

        Try

            objTxn = New bDailyTransactions

            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return True

            For Each R In dt.Rows

                With objTxn

                    ' Loads the account into the object's Accounts member. AcType and LedgerNumber
                    ' are taken from it below.
                    lRetValue = .Accounts.GetRecord(R("AcNo"), Nothing, 0, 0, True, True)

                    If Not lRetValue Then

                        ' Messages are appended with a '|' separator. The row is skipped and gets
                        ' no DailyAuto; the next row gets a fresh object.
                        ErrorStr &= "Account Number not found|"
                        objTxn = New bDailyTransactions
                        Continue For

                    Else

                        ' InitTrn runs on the same object reused from the previous row, before any
                        ' of this row's fields are set.
                        .InitTrn()

                        .AcNo = R("Acno")
                        .Amount = R("Amount")
                        .BranchCode = R("BranchCode")
                        .TrnDate = R("TrnDate")
                        ' Every cash entry is posted as a cash deposit, whatever its own CrDR
                        ' value. The row's CRDR is read only for the check below.
                        .CrDr = TransactionNatureEnum.CashDeposit
                        .AcType = .Accounts.AcType
                        .TrnType = BookingTrnTypeEnum.Cash
                        .Particulars = R("Particulars").ToString
                        .EntryNode = CShort(R("EntryNode"))
                        .Authorised = 1
                        .OperatorID = R("OPR")
                        .Supervisor = pSpr
                        .AuthorisationNode = pAuthoNode
                        .AuthorisationTime = Now
                        .LedgerNumber = .Accounts.Ledger
                        .VoucherNumber = 1
                        .VoucherTakenFrom = ModuleTypesEnum.DailyTransactions
                        .VoucherType = VoucherTypesEnum.Savings
                        .TrnProcessType = TransProcessEnum.CashierMovement
                        .DepositNumber = 0
                        .SystemGenerated = SystemGeneratedEnum.SystemGenerated

                        If R("ReceiptPrint") = True Then .PrintAdvice = TransPrintAdviceEnum.Printed Else .PrintAdvice = TransPrintAdviceEnum.NotPrinted

                        If R("CRDR") = 6 Then
                            If Not .IsValid Then ErrorStr &= .ErrorStr : Continue For
                            lRetValue = False
                        Else
                            lRetValue = True
                        End If

                        If lRetValue Then .InsertUpdateRecord(DataUpdateEnum.Insert)

                        ' DailyAuto receives the object's TrnAuto after the insert step. This
                        ' links the entry to its posted transaction so PassRejectBatch saves the
                        ' link with the rest of the stamp.
                        R("DailyAuto") = .TrnAuto

                    End If

                End With

            Next

            Return True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GenerateCashTransactions", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Posts each clearing entry through one bClearingTransactions object, copying the cheque
    ''' details from the row. An empty or missing list returns True at once. A row that fails
    ''' validation or insert gets no DailyAuto, and the function still returns True.
    ''' </summary>
    Private Function GenerateClearingTransactions(ByRef dt As DataTable, ByVal objCMSDailyColl As bCMSDailyCollection, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pAuthoTime As Date)
        Dim R As DataRow
        Dim objClamas As bClearingTransactions
        Dim lRetValue As Boolean = False

        Try

            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return True

            objClamas = New bClearingTransactions

            For Each R In dt.Rows

                With objClamas
                    .BranchCode = R("BranchCode")
                    .Acno = R("AcNo")
                    .TrnType = BookingTrnTypeEnum.Clearing
                    .Particulars = R("Particulars").ToString

                    ' Cheque, bank and clearing fields are taken from the row as stored, without
                    ' the zero defaults that FillProperties applies.
                    .ChequeNumber = R("ChequeNo")
                    .ChequeDate = R("ChequeDate")
                    .Amount = R("Amount")
                    .CrDr = TransactionNatureEnum.ClearingVoucherEntry
                    .drawername = R("DrawerName").ToString
                    .BankCode = R("BankCode")
                    .ClgBranch = R("ClgBranch")
                    .ClgType = R("ClgType")
                    .TrnDate = R("TrnDate")
                    .EntryNode = R("EntryNode")
                    ' EntryTime and AuthorisationTime receive the current time of day as a string,
                    ' not a full date.
                    .EntryTime = System.DateTime.Now.TimeOfDay.ToString()
                    .OperatorID = R("Opr")

                    .MyTrnOption = BookingClgTrnOption.CMSTrn
                    .VoucherType = VoucherTypesEnum.Savings
                    .VoucherTakenFrom = ModuleTypesEnum.ClamasTransactions
                    .Authorised = 1
                    .AuthorisationNode = pAuthoNode
                    .AuthorisationTime = System.DateTime.Now.TimeOfDay.ToString()
                    .Supervisor = pSpr
                    .SystemGenerated = 1
                    .TrnProcessType = TransProcessEnum.CashierMovement
                End With

                With objClamas
                    ' Unlike the cash and transfer paths, a failure here replaces ErrorStr instead
                    ' of appending to it, so after the loop ErrorStr holds only the last failing
                    ' row's message. After a validation failure the same object carries on to the
                    ' next row.
                    If Not .IsValid(Nothing) Then
                        ErrorStr = objClamas.ErrorStr
                    Else
                        Dim ClgScroll As String = String.Empty

                        If Not .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            ErrorStr = objClamas.ErrorStr
                            ' After a failed insert the object is replaced, so the next row starts
                            ' on a new one.
                            objClamas = New bClearingTransactions
                        Else
                            ' DailyAuto is written only after a successful insert.
                            R("DailyAuto") = objClamas.TrnAuto
                        End If
                    End If

                End With

            Next

            Return True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GenerateClearingTransactions", gModuleName)

        Finally

            objClamas = Nothing

        End Try


    End Function

    ''' <summary>
    ''' Posts each transfer entry as two legs on one reused bDailyTransactions object: a transfer
    ''' debit on AcNo, then a credit of the same amount on TrfAcno. A debit account that cannot be
    ''' found skips the row with an appended message. The function returns True regardless of
    ''' failures on individual rows.
    ''' </summary>
    Private Function GenerateTransferTransactions(ByRef dt As DataTable, ByVal objCMSDailyColl As bCMSDailyCollection, ByVal pSpr As Integer, ByVal pAuthoNode As Integer, ByVal pAuthoTime As Date)
        Dim R As DataRow
        Dim lRetValue As Boolean = False

        Dim objTxn As bDailyTransactions

        Try

            objTxn = New bDailyTransactions

            If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return True

            For Each R In dt.Rows

                With objTxn

                    lRetValue = .Accounts.GetRecord(R("AcNo"), Nothing, 0, 0, True, True)

                    If Not lRetValue Then

                        ErrorStr &= "Account Number not found|"
                        objTxn = New bDailyTransactions
                        Continue For

                    Else

                        .InitTrn()

                        .AcNo = R("Acno")
                        .Amount = R("Amount")
                        .BranchCode = R("BranchCode")
                        .CrDr = TransactionNatureEnum.TransferDebit
                        .AcType = .Accounts.AcType
                        .TrnType = BookingTrnTypeEnum.TransactionByTransfer
                        .TrnDate = R("TrnDate")
                        .Particulars = R("Particulars").ToString
                        .EntryNode = CShort(R("EntryNode"))
                        .Authorised = 1
                        .OperatorID = R("OPR")
                        .Supervisor = pSpr
                        .AuthorisationNode = pAuthoNode
                        .AuthorisationTime = Now
                        .LedgerNumber = .Accounts.Ledger
                        .VoucherNumber = 1
                        .VoucherTakenFrom = ModuleTypesEnum.DailyTransactions
                        .VoucherType = VoucherTypesEnum.Savings
                        .TrnProcessType = TransProcessEnum.CashierMovement
                        .DepositNumber = 0
                        .SystemGenerated = SystemGeneratedEnum.SystemGenerated

                        If R("ReceiptPrint") = True Then .PrintAdvice = TransPrintAdviceEnum.Printed Else .PrintAdvice = TransPrintAdviceEnum.NotPrinted

                        lRetValue = True

                        If lRetValue Then .InsertUpdateRecord(DataUpdateEnum.Insert)

                        ' DailyAuto records the debit leg's transaction number. The credit leg's
                        ' number is not stored in the row.
                        R("DailyAuto") = .TrnAuto

                        ' No InitTrn runs between the two legs and TrnDate is not set again, so
                        ' the credit leg keeps the debit leg's TrnDate and any other field left
                        ' unassigned.
                        .AcNo = R("TrfAcno")
                        .Amount = R("Amount")
                        .BranchCode = R("BranchCode")
                        .CrDr = TransactionNatureEnum.Credit
                        .AcType = .Accounts.AcType
                        .TrnType = BookingTrnTypeEnum.TransactionByTransfer
                        .Particulars = R("Particulars")
                        .EntryNode = CShort(R("EntryNode"))
                        .Authorised = 1
                        .OperatorID = R("OPR")
                        .Supervisor = pSpr
                        .AuthorisationNode = pAuthoNode
                        .AuthorisationTime = Now
                        .LedgerNumber = .Accounts.Ledger
                        .VoucherNumber = 1
                        .VoucherTakenFrom = ModuleTypesEnum.DailyTransactions
                        .VoucherType = VoucherTypesEnum.Savings
                        .TrnProcessType = TransProcessEnum.CashierMovement
                        .DepositNumber = 0
                        .SystemGenerated = SystemGeneratedEnum.SystemGenerated
                        If R("ReceiptPrint") = True Then .PrintAdvice = TransPrintAdviceEnum.Printed Else .PrintAdvice = TransPrintAdviceEnum.NotPrinted

                        If R("CRDR") = 6 Then
                            If Not .IsValid Then ErrorStr &= .ErrorStr : Continue For
                            lRetValue = False
                        Else
                            lRetValue = True
                        End If

                        If lRetValue Then .InsertUpdateRecord(DataUpdateEnum.Insert)

                    End If

                End With

            Next

            Return True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GenerateTransferTransactions", gModuleName)

        End Try

    End Function

    Private Function GenerateOCCTransactions(ByRef dt As DataTable, ByVal objCMSDailyColl As bCMSDailyCollection) As Object
        Dim lRetValue As Boolean = False

        Try

            If IsNothing(dt) OrElse dt.Rows.Count > 0 Then Return True

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GenerateOCCTransactions", gModuleName)

        End Try

        Return lRetValue

    End Function

End Class
