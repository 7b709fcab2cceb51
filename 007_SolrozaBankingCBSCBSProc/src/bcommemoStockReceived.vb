' Loads, edits and saves one commemorative stock received row through a dcommemoStockReceived data
' object, keeping the row in a DataTable field and mirroring its columns in properties. GetRecord
' fills the properties from row 0, and InsertUpdateRecord copies them back with FillRs, hands the
' table to the data layer, then re-reads them. Pass authorises a row: it checks the maker-checker
' and status rules, reads the two GL account numbers from the master, saves, then adds the units
' to branch stock and posts a debit and credit voucher pair. Reject saves the same authorisation
' fields with Status 9 and posts nothing. Broken business rules return False with a message ending
' in "|" in strError, while exceptions are wrapped by LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.CBSData

Public Class bcommemoStockReceived
    Inherits BusinessCommon

    '/// Class Name     : bcommemoStockReceived
    '/// Table Name     : commemoStockReceived
    '/// Purpose        : Provide Business Logic for Table commemoStockReceived

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bcommemoStockReceived"

    ''' <summary>
    ''' Holds the reason for the last False from Pass or Reject. Each message ends with "|".
    ''' </summary>
    Public strError As String
    ''' <summary>
    ''' Table from the last GetRecord, or the one built for an insert. FillProperties and FillRs
    ''' touch only row 0, so it must hold at least one row before either runs.
    ''' </summary>
    Private rsMain As DataTable

    '/// Property       : Auto
    '/// Column Name    : Auto

    Private mvarAuto As Integer
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(value As Integer)
            mvarAuto = value
        End Set
    End Property

    Private mvarCommemoCode As String
    Public Property CommemoCode() As String
        Get
            CommemoCode = mvarCommemoCode
        End Get
        Set(value As String)
            mvarCommemoCode = value
        End Set
    End Property

    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, like EntryTime and AuthoTime, so a null column can be held as Nothing rather
    ''' than a date.
    ''' </summary>
    Private mvarReceivedDate As Object
    Public Property ReceivedDate() As Object
        Get
            ReceivedDate = mvarReceivedDate
        End Get
        Set(value As Object)
            mvarReceivedDate = value
        End Set
    End Property

    Private mvarNoOfUnits As Integer
    Public Property NoOfUnits() As Integer
        Get
            NoOfUnits = mvarNoOfUnits
        End Get
        Set(value As Integer)
            mvarNoOfUnits = value
        End Set
    End Property

    Private mvarOPR As Integer
    Public Property OPR() As Integer
        Get
            OPR = mvarOPR
        End Get
        Set(value As Integer)
            mvarOPR = value
        End Set
    End Property

    Private mvarEntryTime As Object
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(value As Object)
            mvarEntryTime = value
        End Set
    End Property

    Private mvarEntryNode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Private mvarSPR As Integer
    Public Property SPR() As Integer
        Get
            SPR = mvarSPR
        End Get
        Set(value As Integer)
            mvarSPR = value
        End Set
    End Property

    Private mvarAuthoTime As Object
    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(value As Object)
            mvarAuthoTime = value
        End Set
    End Property

    Private mvarAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(value As Integer)
            mvarAuthoNode = value
        End Set
    End Property

    Private mvarAuthorised As Integer
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(value As Integer)
            mvarAuthorised = value
        End Set
    End Property

    Private mvarStatus As Integer
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(value As Integer)
            mvarStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 into the properties. A null column gives "" for the code, 0 for integers and
    ''' Nothing for the date-like fields. An empty or missing table raises an error here, which is
    ''' wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With RsMain
                ' IIf evaluates both branches, so the column is read even when it is DBNull. The
                ' chosen value is converted to the property type on assignment.
                Me.CommemoCode = IIf(IsDBNull(.Rows(0)("CommemoCode")), "", .Rows(0)("CommemoCode"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Me.ReceivedDate = IIf(IsDBNull(.Rows(0)("ReceivedDate")), Nothing, .Rows(0)("ReceivedDate"))
                Me.NoOfUnits = IIf(IsDBNull(.Rows(0)("NoOfUnits")), 0, .Rows(0)("NoOfUnits"))
                Me.OPR = IIf(IsDBNull(.Rows(0)("opr")), 0, .Rows(0)("opr"))
                Me.EntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), Nothing, .Rows(0)("EntryTime"))
                Me.EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                Me.SPR = IIf(IsDBNull(.Rows(0)("SPR")), 0, .Rows(0)("SPR"))
                Me.AuthoTime = IIf(IsDBNull(.Rows(0)("AuthoTime")), Nothing, .Rows(0)("AuthoTime"))
                Me.AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                Me.Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: it writes every property except Auto into row 0 of RsMain, ready
    ''' for the data layer to save.
    ''' </summary>
    Private Sub FillRs()
        Try
            With RsMain
                ' An empty code is stored as 0, not DBNull. The integer lines below store the
                ' value unchanged, so those columns never receive DBNull from here.
                .Rows(0)("CommemoCode") = IIf(Me.CommemoCode = "", 0, Me.CommemoCode)
                .Rows(0)("BranchCode") = IIf(Me.BranchCode = 0, 0, Me.BranchCode)
                .Rows(0)("ReceivedDate") = FormatDateForDB(Me.ReceivedDate)
                .Rows(0)("NoOfUnits") = IIf(Me.NoOfUnits = 0, 0, Me.NoOfUnits)
                .Rows(0)("OPR") = IIf(Me.OPR = 0, 0, Me.OPR)
                ' Only a real date is kept. Nothing, DBNull or a non-date value such as "abc" is
                ' written as DBNull.Value. AuthoTime below follows the same rule.
                .Rows(0)("EntryTime") = IIf(IsNothing(Me.EntryTime) OrElse IsDBNull(Me.EntryTime) OrElse Not IsDate(Me.EntryTime), DBNull.Value, Me.EntryTime)
                .Rows(0)("EntryNode") = IIf(Me.EntryNode = 0, 0, Me.EntryNode)
                .Rows(0)("SPR") = IIf(Me.SPR = 0, 0, Me.SPR)
                .Rows(0)("AuthoTime") = IIf(IsNothing(Me.AuthoTime) OrElse IsDBNull(Me.AuthoTime) OrElse Not IsDate(Me.AuthoTime), DBNull.Value, Me.AuthoTime)
                .Rows(0)("AuthoNode") = IIf(Me.AuthoNode = 0, 0, Me.AuthoNode)
                .Rows(0)("Authorised") = IIf(Me.Authorised = 0, 0, Me.Authorised)
                .Rows(0)("Status") = IIf(Me.Status = 0, 0, Me.Status)
            End With
        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row, and only then are the
    ''' properties refreshed. On False the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim dmatMain As New dcommemoStockReceived
            dmatMain = New dcommemoStockReceived
            ' RsMain is replaced even when no record is found, so a later Update-mode save works
            ' on whatever this call returned.
            RsMain = dmatMain.GetRecord(pAuto, Nothing)

            GetRecord = False
            If Not RsMain Is Nothing Then
                If RsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            dmatMain = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' In Update mode RsMain must already hold the row from an earlier GetRecord, because FillRs
    ''' writes into its row 0. In Insert mode a new row is added first.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dmatmain As New dcommemoStockReceived
        Try
            dmatmain = New dcommemoStockReceived
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If RsMain Is Nothing Then RsMain = New DataTable
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Replaces RsMain, including the table just created above, with the data layer's
                ' result for key 0. The new row is then appended to that table.
                GetRecord(0)
                Dim newRow As DataRow = RsMain.NewRow
                RsMain.Rows.Add(newRow)
            End If

            FillRs()

            ' The result is whatever the data layer reports for saving the whole table.
            InsertUpdateRecord = dmatmain.InsertUpdateRecord(RsMain)

            ' Re-reads row 0 after the save, so the properties show the table as the data layer
            ' left it.
            FillProperties()
            dmatmain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function AutoNo() As Integer
        Dim dmatMain As New dcommemoStockReceived
        Try
            ' The Finally clause runs after this value is computed, so clearing the reference does
            ' not affect the result.
            Return dmatMain.GetAutoNo
        Catch myError As Exception
            Throw LANVOVEXError(myError, "AutoNo", gModuleName)
        Finally
            dmatMain = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dmatMain As dcommemoStockReceived = Nothing
        Dim rsTmp As New DataTable

        Try
            dmatMain = New dcommemoStockReceived

            rsTmp = dmatMain.GetList
            ' Return captures the table before the Finally clause sets rsTmp to Nothing, so the
            ' caller still gets it.
            Return rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTmp = Nothing
            dmatMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pSpr defaults to 0 and is passed to the data layer unchanged, along with the branch.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dmatMain As dcommemoStockReceived = Nothing
        Dim rsTmp As New DataTable

        Try
            dmatMain = New dcommemoStockReceived

            rsTmp = dmatMain.GetListAuthorised(pBranchCode, pSpr)
            Return rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTmp = Nothing
            dmatMain = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False with strError set when the record is missing or already authorised, when the
    ''' authoriser is the entry operator, when the code is not in the master, or when the save
    ''' fails. pAmt is the voucher amount; the stock change uses NoOfUnits.
    ''' </summary>
    Public Function Pass(ByVal pAuto As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pAmt As Decimal) As Boolean
        Dim lBalGlAcNo As Double
        Dim lCreditGLAcNo As Double
        Dim lCmtStockDtl As bCommemoStockDtl = New bCommemoStockDtl
        Dim bCommemoRativemst As bCommemoRativeMst = New bCommemoRativeMst
        Try
            If GetRecord(pAuto) = True Then
                ' SPR is set before the check so that it can be compared with OPR. For example,
                ' OPR 5 and pSpr 5 exit with False and nothing is saved.
                Me.SPR = pSpr
                If Me.SPR = Me.OPR Then
                    strError = "Entry Operator and Authoriser can not be same|"
                    Exit Function
                End If
                ' Runs after the operator check, so a same-operator attempt on an already
                ' authorised row reports the operator message.
                If Me.Authorised = 1 Then
                    strError = "Record Already Authorised|"
                    Exit Function
                End If
                ' These four assignments change only the properties. Nothing reaches the database
                ' until the Update save below, so an exit at the master lookup leaves the stored
                ' row untouched.
                Me.Authorised = 1
                Me.AuthoTime = Now
                Me.AuthoNode = pTerminal
                Me.Status = 0
                ' If no master record matches the trimmed code, nothing is posted and strError is
                ' set.
                If bCommemoRativemst.GetRecordCode(CommemoCode.ToString().Trim(), Nothing) Then
                    ' The master's balance account becomes the debit side and its credit account
                    ' the credit side of the vouchers.
                    lBalGlAcNo = bCommemoRativemst.BalanceGlAcno
                    lCreditGLAcNo = bCommemoRativemst.CreditGLAcno
                Else
                    strError = "Commemorative Code Not Found|"
                    Exit Function
                End If
                ' Stock and vouchers are posted only after this row is saved.
                ' Update mode writes into row 0 of the table that GetRecord(pAuto) loaded above.
                If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                    ' The stock is changed by NoOfUnits, not by pAmt. For example, 10 units adds
                    ' 10 to both Received and Balance.
                    UpdateStockDetail(Me.BranchCode, Me.CommemoCode, Me.NoOfUnits)
                    ' pAmt is passed as both the credit and the debit amount, so the two voucher
                    ' legs carry equal sums.
                    GenerateCommemoStockReceivedVouchers(Me.BranchCode, lCreditGLAcNo, lBalGlAcNo, pSpr, pTerminal, pAmt, pAmt)
                    ' Set only after stock and vouchers were posted without an exception. An
                    ' exception from either is wrapped and rethrown by the handler below.
                    Pass = True
                Else
                    strError = "Error While Passing The Record|"
                End If
            Else
                strError = "Record Not Found|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pCode is the Auto key passed to GetRecord. Unlike Pass, no Authorised check is made before
    ''' the update.
    ''' </summary>
    Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer) As Boolean
        Try
            If GetRecord(pCode) = True Then
                Me.SPR = pSpr
                If Me.SPR = Me.OPR Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                End If
                ' Authorised is set to 1 in both Pass and Reject, so Status (9 here, 0 in Pass) is
                ' what tells a rejected row from a passed one.
                Me.Authorised = 1
                Me.AuthoTime = Now
                Me.AuthoNode = pTerminal
                Me.Status = 9
                If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                    Reject = True
                Else
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") & "|"
                End If
            Else
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Appended to by each voucher posting and never cleared in this class, so messages build up
    ''' across calls on the same instance.
    ''' </summary>
    Public VoucherGenMsg As String

    ''' <summary>
    ''' Posts the debit leg first, then the credit leg. Operator and terminal fill both the entry
    ''' and authorisation fields, so each voucher is created already authorised.
    ''' </summary>
    Private Function GenerateCommemoStockReceivedVouchers(ByVal lgBranchId As Integer, ByVal dblCrAcNo As Double, ByVal dblDrAcNo As Double, _
      ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal crAmt As Decimal, ByVal DrAmt As Decimal) As Boolean
        Dim objTrns As bDailyTransactions
        Try
            Dim lgScroll As Integer
            Dim lgBatch As Integer
            Try
                'Debit
                objTrns = New bDailyTransactions
                With objTrns
                    .BranchCode = lgBranchId
                    .AcNo = dblDrAcNo
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                    .Amount = DrAmt
                    .TrnType = Enums.EnumClass.TransactionTypeEnum.Transfer
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.TransferVoucher
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = DrAmt
                    .Particulars = "Commemorative Stock Receivesd:Acno #" & dblDrAcNo
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.CommemorativeStockReceivedEntry
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Commemorative
                    .TrnAuto = 0
                    .ScrollID = 0
                    ' The debit leg starts with scroll and batch set to 0. The values the object
                    ' holds after its insert are read back below.
                    .TDBatchNumber = 0
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    ' Read after the insert so that the credit leg can reuse the same scroll and
                    ' batch, which groups the pair.
                    lgScroll = .ScrollID
                    lgBatch = .TDBatchNumber
                    ' TrnAuto is read after the insert, so the message shows the value the insert
                    ' left on the object.
                    VoucherGenMsg &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0265"), .TrnAuto, DrAmt) & "|"
                End With
                objTrns = Nothing
                objTrns = New bDailyTransactions
                'Credit
                With objTrns
                    .BranchCode = lgBranchId
                    .AcNo = dblCrAcNo
                    .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                    .Amount = crAmt
                    .TrnType = Enums.EnumClass.TransactionTypeEnum.Transfer
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .TrnProcessType = Enums.EnumClass.TransProcessEnum.TransferVoucher
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = crAmt
                    .Particulars = "Commemorative Stock Receivesd:Acno #" & dblCrAcNo
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.CommemorativeStockReceivedEntry
                    .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Commemorative
                    .TrnAuto = 0
                    ' Reuses the debit leg's scroll and batch numbers.
                    .ScrollID = lgScroll
                    .TDBatchNumber = lgBatch
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    ' Formats the message with DrAmt. Pass sends the same amount for both legs, so
                    ' the figure matches crAmt.
                    VoucherGenMsg &= String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0265"), .TrnAuto, DrAmt) & "|"
                End With
                Return True
            Catch myError As Exception
                Throw LANVOVEXError(myError, "ApplyServiceTaxLog", gModuleName)
            End Try
        Finally
            objTrns = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds pAmt to the Received and Balance figures of the branch stock row for pCode. If a row is
    ''' found it is updated; otherwise a new one is inserted. For example, Received 40 and Balance
    ''' 25 plus 10 units become 50 and 35.
    ''' </summary>
    Private Function UpdateStockDetail(ByVal lgBranchId As Integer, ByVal pCode As String, ByVal pAmt As Decimal) As Boolean
        Dim bCmtStockDtl As bCommemoStockDtl = New bCommemoStockDtl
        Try
            With bCmtStockDtl
                ' The 0 and Nothing arguments are passed as they stand. A True result means an
                ' existing row was loaded into the object.
                If .GetRecordTeller(pCode, lgBranchId, 0, Nothing) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Received += pAmt
                    .Balance += pAmt
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                Else
                    ' With no row found, the keys are set and the increments apply to whatever the
                    ' fresh object holds before the insert.
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Received += pAmt
                    .Balance += pAmt
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                End If
            End With
            Return True
        Catch myError As Exception
            Throw LANVOVEXError(myError, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function
End Class
