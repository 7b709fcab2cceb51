' Keeps one customer sale of a commemorative item in memory, moving it between typed properties
' and a one-row DataTable from the dCommemoCustIsuueTrn data layer. GetRecord or GetRecordDaily
' loads the table into rsMain, and FillProperties copies row 0 into the properties.
' InsertUpdateRecord copies the properties back with FillRs, saves through the data layer and
' reloads the properties from the saved row. Pass and Reject build on these steps: each loads a
' sale, refuses one already marked authorised, stamps supervisor, node and time, and saves it;
' Pass then lowers the branch's stock balance through bCommemoStockDtl. Lookup and authorisation
' refusals return False with ErrorStr set, while exceptions are rethrown through LANVOVEXError,
' tagged with the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSEnums.EnumModuleCodes
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions
Imports Solroza.Banking.CBS.DateManipulation

Public Class bCommemoCustIsuueTrn
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed alongside each method's name to LANVOVEXError whenever an exception is rethrown.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommemoCustIsuueTrn"

#Region " Declarations "
    ''' <summary>
    ''' Set to a readable message when a lookup or authorisation check fails and the method returns
    ''' False; nothing here clears it on success, so it may still hold text from an earlier call.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Working table whose row 0 is the current record; FillProperties reads it and FillRs writes
    ''' it, and every load replaces it, so an update saves whatever record was loaded last.
    ''' </summary>
    Private rsMain As DataTable

    Private mvarAuto As Integer
    Private mvarDailyAuto As Integer
    Private mvarCommemoCode As String
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Object so that a null column can be kept as Nothing; FillRs passes it through
    ''' FormatDateForDB before storing it.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarNoOfUnits As Integer
    Private mvarAmount As Decimal
    Private mvarInComeAmount As Decimal
    Private mvarOPR As Integer
    ''' <summary>
    ''' EntryTime and AuthoTime are both Objects for the same reason; FillRs stores DBNull for
    ''' either one unless it holds a value that IsDate accepts.
    ''' </summary>
    Private mvarEntryTime As Object
    Private mvarEntryNode As Integer
    Private mvarSPR As Integer
    Private mvarAuthoTime As Object
    Private mvarAuthoNode As Integer
    Private mvarAuthorised As Integer
    Private mvarStatus As Integer
    Private mvarFaceValue As Integer
    Private mvarSellValue As Integer
    ''' <summary>
    ''' Accumulates one message per voucher posted by GenerateCommemoStockHoLost, each followed by a
    ''' pipe; nothing in this class resets it.
    ''' </summary>
    Public VoucherGenMsg As String
#End Region

#Region " Object Properties "
    ''' <summary>
    ''' Neither FillProperties nor FillRs reads or writes Auto against rsMain, so it holds only what
    ''' a caller assigns.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    Public Property CommemoCode() As String
        Get
            CommemoCode = mvarCommemoCode
        End Get
        Set(ByVal Value As String)
            mvarCommemoCode = Value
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

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property NoOfUnits() As Integer
        Get
            NoOfUnits = mvarNoOfUnits
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfUnits = Value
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

    Public Property InComeAmount() As Decimal
        Get
            InComeAmount = mvarInComeAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInComeAmount = Value
        End Set
    End Property

    Public Property FaceValue() As Integer
        Get
            FaceValue = mvarFaceValue
        End Get
        Set(ByVal Value As Integer)
            mvarFaceValue = Value
        End Set
    End Property

    Public Property SellValue() As Integer
        Get
            SellValue = mvarSellValue
        End Get
        Set(ByVal Value As Integer)
            mvarSellValue = Value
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

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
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

    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthoTime = Value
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

    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into 0 for numeric columns, an
    ''' empty string for CommemoCode and Nothing for the three time columns; the table must have a
    ''' row, which GetRecord and GetRecordDaily check before calling here.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))
                CommemoCode = IIf(IsDBNull(.Rows(0).Item("CommemoCode")), "", .Rows(0).Item("CommemoCode"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), Nothing, .Rows(0).Item("TrnDate"))
                NoOfUnits = IIf(IsDBNull(.Rows(0).Item("NoOfUnits")), 0, .Rows(0).Item("NoOfUnits"))
                FaceValue = IIf(IsDBNull(.Rows(0).Item("FaceValue")), 0, .Rows(0).Item("FaceValue"))
                SellValue = IIf(IsDBNull(.Rows(0).Item("SellValue")), 0, .Rows(0).Item("SellValue"))
                Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                InComeAmount = IIf(IsDBNull(.Rows(0).Item("InComeAmount")), 0, .Rows(0).Item("InComeAmount"))
                OPR = IIf(IsDBNull(.Rows(0).Item("opr")), 0, .Rows(0).Item("opr"))
                EntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), Nothing, .Rows(0).Item("EntryTime"))
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                SPR = IIf(IsDBNull(.Rows(0).Item("SPR")), 0, .Rows(0).Item("SPR"))
                AuthoTime = IIf(IsDBNull(.Rows(0).Item("AuthoTime")), Nothing, .Rows(0).Item("AuthoTime"))
                AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties that writes the properties into row 0 of rsMain, so the target row
    ''' must already sit at index 0. The IIf tests on numeric properties yield the same value either
    ''' way, while an empty CommemoCode is stored as 0 rather than as an empty string.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("DailyAuto") = IIf(DailyAuto = 0, 0, DailyAuto)
                .Rows(0).Item("CommemoCode") = IIf(CommemoCode = "", 0, CommemoCode)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0).Item("TrnDate") = FormatDateForDB(TrnDate)
                .Rows(0).Item("NoOfUnits") = IIf(NoOfUnits = 0, 0, NoOfUnits)
                .Rows(0).Item("FaceValue") = IIf(FaceValue = 0, 0, FaceValue)
                .Rows(0).Item("SellValue") = IIf(SellValue = 0, 0, SellValue)
                .Rows(0).Item("Amount") = IIf(Amount = 0, 0, Amount)
                .Rows(0).Item("InComeAmount") = IIf(InComeAmount = 0, 0, InComeAmount)
                .Rows(0).Item("OPR") = IIf(OPR = 0, 0, OPR)
                ' A time that is Nothing, DBNull or not a date, for example the text "n/a", is
                ' stored as DBNull, so only date values reach the column.
                .Rows(0).Item("EntryTime") = IIf((IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse Not IsDate(EntryTime)), DBNull.Value, EntryTime)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0).Item("SPR") = IIf(SPR = 0, 0, SPR)
                .Rows(0).Item("AuthoTime") = IIf((IsNothing(AuthoTime) OrElse IsDBNull(AuthoTime) OrElse Not IsDate(AuthoTime)), DBNull.Value, AuthoTime)
                .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region " Public methods "

    ''' <summary>
    ''' Loads the sale whose Auto key is pAuto. rsMain is replaced by whatever the data layer
    ''' returns even when no row comes back; in that case the properties keep their previous values
    ''' and False is returned.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim dbObj As New dCommemoCustIsuueTrn
            dbObj = New dCommemoCustIsuueTrn

            rsMain = dbObj.GetRecord(pAuto)
            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If

            dbObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordDaily(ByVal DailyAutoNo As Integer) As Boolean
        Dim dbObj As dCommemoCustIsuueTrn
        Try
            dbObj = New dCommemoCustIsuueTrn
            If (IsDateNull(TrnDate)) Then
                rsMain = dbObj.GetRecordDaily(DailyAutoNo)
            Else
                rsMain = dbObj.GetRecordDaily(DailyAutoNo)
            End If

            ' A Nothing table and an empty table both count as a miss, so FillProperties is only
            ' reached when row 0 exists.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordDaily", gModuleName)
        Finally
            dbObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For Insert, a fresh row is appended to the table that GetRecord(0) leaves in rsMain, and
    ''' FillRs then fills it. For Update, rsMain must already hold the record from an earlier
    ''' GetRecord or GetRecordDaily, because FillRs overwrites its row 0. UpdateMode is ByRef but is
    ''' only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dbObj As New dCommemoCustIsuueTrn
        Try
            dbObj = New dCommemoCustIsuueTrn
            If UpdateMode = DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Called for the table it leaves in rsMain, which supplies the columns of the new
                ' row.
                GetRecord(0)
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            Dim blnResult As Boolean = dbObj.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the save so the properties reflect the row as the data layer
            ' left it, whether or not the save reported success.
            FillProperties()

            dbObj = Nothing
            InsertUpdateRecord = blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises the sale found by its daily auto number. It fails with ErrorStr set when the
    ''' sale is missing or already authorised. On success it saves the sale, then lowers branch
    ''' stock by the sale's unit count.
    ''' </summary>
    Public Function Pass(ByVal pBranchID As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer, ByVal pSpr As Short, ByVal pAuthoNode As Short) As Boolean
        Pass = False
        Dim ReverseOnly As Boolean = False
        Try
            If IsDateNull(pTrnDate) Then ReverseOnly = True
            If Not (GetRecordDaily(pAutoNo)) Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If
            ' A null Authorised column loads as 0 and so counts as not yet authorised here.
            If Authorised = CShort(AuthorisedEnum.Authorised) Then
                ErrorStr = "Record is already authorised"
                Return False
            End If
            ' These stamps are set before the save because InsertUpdateRecord writes them into the
            ' row through FillRs.
            Authorised = AuthorisedEnum.Authorised
            SPR = pSpr
            AuthoNode = pAuthoNode
            AuthoTime = Now
            ' The sale record is written first, and the stock is reduced only once that save
            ' succeeds, so a failed save leaves the stock as it was. For example, a stock
            ' balance of 50 and a sale of 3 units leaves 47.
            If Not InsertUpdateRecord(DataUpdateEnum.Update) Then Return False
            ' The unit count, not Amount, is what leaves the stock balance.
            Return UpdateBrStockDetail(BranchCode, CommemoCode, NoOfUnits)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects a sale without touching stock. It sets Authorised to the same authorised value that
    ''' Pass uses, plus Status to Reject, so a later Pass or Reject on this record fails as already
    ''' authorised. Unlike Pass, it finds the record through GetRecord, so pAutoNo is the Auto key
    ''' rather than a daily auto number.
    ''' </summary>
    Public Function Reject(ByVal pBranchID As Integer, ByVal pTrnDate As Object, ByVal pAutoNo As Integer, ByVal pSpr As Short, ByVal pAuthoNode As Short) As Boolean
        Reject = False
        Dim ReverseOnly As Boolean = False
        Try
            If IsDateNull(TrnDate) Then ReverseOnly = True
            If Not GetRecord(pAutoNo) Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If
            If Authorised = CShort(AuthorisedEnum.Authorised) Then
                ErrorStr = "Record is already authorised"
                Return False
            End If
            Authorised = CShort(AuthorisedEnum.Authorised)
            Status = CShort(AuthStatusEnum.Reject)
            SPR = pSpr
            AuthoNode = pAuthoNode
            AuthoTime = Now
            ' Only the sale record is saved, and the result of that save is the method's result.
            Return InsertUpdateRecord(DataUpdateEnum.Update)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Posts one miscellaneous-nature daily transaction for pAmt on the debit account in
    ''' process-only mode. It uses lgOpr as both operator and supervisor and lgTerminalNo as both
    ''' entry and authorisation node, with the authorisation time set to now.
    ''' </summary>
    Private Function GenerateCommemoStockHoLost(ByVal lgBranchId As Integer, ByVal dblCrAcNo As Double, _
            ByVal dblDrAcNo As Double, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal pAmt As Decimal) As Boolean

        Dim ltrn As bDailyTransactions
        Try
            ltrn = New bDailyTransactions
            With ltrn
                .BranchCode = lgBranchId
                .AcNo = dblDrAcNo
                .CrDr = TransactionNatureEnum.tnMisc
                .Amount = pAmt
                .TrnType = 3
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = TransProcessEnum.prProcessOnly
                .EntryNode = CShort(lgTerminalNo)
                .AuthorisationNode = CShort(lgTerminalNo)
                .AuthorisationTime = Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Stock Ho Lost:Acno #" & dblDrAcNo
                .VoucherType = VoucherTypesEnum.vtCommemoCustIsuueHoLost
                .VoucherTakenFrom = ModuleTypesEnum.Commemorative
                ' TrnAuto, ScrollID and TDBatchNumber are zeroed before the insert; TrnAuto is
                ' read back afterwards, so the message reports whatever value the insert leaves
                ' there.
                .TrnAuto = 0
                .ScrollID = 0
                .TDBatchNumber = 0
                .InsertUpdateRecord(DataUpdateEnum.Insert)
                Dim lScrollId As Integer = .ScrollID
                Dim BatchNumber As Integer = .TDBatchNumber
                ' Msg0265 is formatted with TrnAuto as its first argument and the amount as its
                ' second, and a pipe separates it from any later message.
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"

            End With
            ltrn = Nothing

            ltrn = New bDailyTransactions
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCommemoStockHoLost", gModuleName)
        Finally
            ltrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer and returns its Integer; neither rsMain nor any
    ''' property changes.
    ''' </summary>
    Public Function GetRecordByDailyAutoNo(ByVal DailyAutoNo As Integer) As Integer
        Dim dbObj As New dCommemoCustIsuueTrn
        Try
            Return dbObj.GetRecordByDailyAutoNo(DailyAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAutoNo", gModuleName)
        Finally
            dbObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the teller stock row for the code and branch through bCommemoStockDtl. Only when one
    ''' is found does it subtract pAmt from its Balance and save it; a missing stock row leaves
    ''' everything unchanged and still returns True.
    ''' </summary>
    Private Function UpdateBrStockDetail(ByVal lgBranchId As Integer, ByVal pCode As String, ByVal pAmt As Decimal) As Boolean
        Dim lObj As New bCommemoStockDtl

        Try
            With lObj
                If .GetRecordTeller(pCode, lgBranchId, 0, Nothing) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    ' The subtraction has no floor, so a balance of 10 less 12 units is saved as
                    ' -2.
                    .Balance = .Balance - pAmt
                    .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function

#End Region

End Class
