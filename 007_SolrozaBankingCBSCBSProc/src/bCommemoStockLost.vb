' Business object for one stock-loss record keyed by an auto number. It loads the record through
' CBSData.dCommemoStockLost into rsMain, copies row 0 into the mvar-backed properties, and writes
' them back into the same row before saving. Callers change properties between GetRecord and
' InsertUpdateRecord; for a new record, InsertUpdateRecord prepares the row itself. Pass and
' Reject both load the record, refuse when the supervisor equals the entry operator, and save it
' as authorised with Status 0 or 9. Only Pass then lowers the bCommemoStockDtl stock by NoOfUnits
' and posts a debit/credit voucher pair. Exceptions are rethrown through LANVOVEXError, while rule
' failures return False and leave a "|"-terminated message in strError.
Option Strict Off
Option Explicit On


Public Class bCommemoStockLost
    Inherits BusinessCommon
    ''' <summary>
    ''' Every LANVOVEXError call receives this name with the method name, so a rethrown exception
    ''' identifies the class it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommemoStockLost"

    ''' <summary>
    ''' Pass and Reject set this to a single "|"-terminated message when a call is refused or fails.
    ''' Nothing here clears it, so a caller reusing the instance should reset it before reading it.
    ''' </summary>
    Public strError As String
    ''' <summary>
    ''' Every load and save goes through this table. FillProperties and FillRs only ever touch
    ''' Rows(0), so the record of interest must be in its first row.
    ''' </summary>
    Private rsMain As DataTable

    Public Sub New()
        MyBase.New()
    End Sub

    Private mvarAuto As Integer
    Private mvarCommemoCode As String
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' TrnDate, EntryTime and AuthoTime are Object so they can hold Nothing when the column is
    ''' DBNull.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarNoOfUnits As Integer
    Private mvarAmount As Decimal
    Private mvarOPR As Integer
    Private mvarEntryTime As Object
    Private mvarEntryNode As Integer
    Private mvarSPR As Integer
    Private mvarAuthoTime As Object
    Private mvarAuthoNode As Integer
    Private mvarAuthorised As Integer
    Private mvarStatus As Integer
    ''' <summary>
    ''' Each posted voucher appends one "|"-terminated message. Nothing resets it, so the text grows
    ''' across several Pass calls on the same instance.
    ''' </summary>
    Public VoucherGenMsg As String


    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning DBNull into "" for the code, Nothing for
    ''' the three dates and 0 for the numbers. Option Strict Off lets the Object from IIf convert
    ''' implicitly to each property's type. IIf evaluates both branches, but both are plain column
    ''' reads here. An empty table makes Rows(0) throw, and the Catch rethrows that.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.CommemoCode = IIf(IsDBNull(.Rows(0).Item("CommemoCode")), "", .Rows(0).Item("CommemoCode"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), Nothing, .Rows(0).Item("TrnDate"))
                Me.NoOfUnits = IIf(IsDBNull(.Rows(0).Item("NoOfUnits")), 0, .Rows(0).Item("NoOfUnits"))
                Me.Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                Me.OPR = IIf(IsDBNull(.Rows(0).Item("opr")), 0, .Rows(0).Item("opr"))
                Me.EntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), Nothing, .Rows(0).Item("EntryTime"))
                Me.EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                Me.SPR = IIf(IsDBNull(.Rows(0).Item("SPR")), 0, .Rows(0).Item("SPR"))
                Me.AuthoTime = IIf(IsDBNull(.Rows(0).Item("AuthoTime")), Nothing, .Rows(0).Item("AuthoTime"))
                Me.AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                Me.Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of rsMain for the data layer.
    ''' Numeric values go through unchanged, so a zero stays zero. An empty CommemoCode is stored as
    ''' 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("CommemoCode") = IIf(CommemoCode = "", 0, CommemoCode)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                ' TrnDate passes through FormatDateForDB rather than being stored as is, so the
                ' stored value can differ from the property until FillProperties reloads it.
                .Rows(0).Item("TrnDate") = FormatDateForDB(TrnDate)
                .Rows(0).Item("NoOfUnits") = IIf(NoOfUnits = 0, 0, NoOfUnits)
                .Rows(0).Item("Amount") = IIf(Amount = 0, 0, Amount)
                .Rows(0).Item("OPR") = IIf(OPR = 0, 0, OPR)
                ' Anything that is not a date becomes DBNull: Nothing, DBNull, or a string such as
                ' "abc" all store DBNull, while a date value is stored as is. AuthoTime below
                ' follows the same rule.
                .Rows(0).Item("EntryTime") = IIf(IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse IsDate(EntryTime) = False, System.DBNull.Value, EntryTime)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0).Item("SPR") = IIf(SPR = 0, 0, SPR)
                .Rows(0).Item("AuthoTime") = IIf(IsNothing(AuthoTime) OrElse IsDBNull(AuthoTime) OrElse IsDate(AuthoTime) = False, System.DBNull.Value, AuthoTime)
                .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Rows(0).Item("Status") = IIf(Status = 0, 0, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for pAuto and fills the properties only
    ''' when that table has at least one row. On False the properties keep their previous values,
    ''' while rsMain now holds the empty or Nothing result.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim clsDCommemoStockLost As New CBSData.dCommemoStockLost
            clsDCommemoStockLost = New CBSData.dCommemoStockLost
            rsMain = clsDCommemoStockLost.GetRecord(pAuto)
            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            clsDCommemoStockLost = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For Update, rsMain must already hold the record from GetRecord. The properties are written
    ''' into that row, the data layer saves it, and the properties are refreshed from the row. The
    ''' result is the data layer's own success flag.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dCommemoStockLost As New CBSData.dCommemoStockLost
        Try
            dCommemoStockLost = New CBSData.dCommemoStockLost
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            ' The Insert path reloads rsMain through GetRecord(0), replacing the table created
            ' just above, then appends a blank row. FillRs writes to Rows(0), so this relies on
            ' GetRecord(0) returning a table with no rows; the appended row then becomes row 0.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                Call GetRecord(0)
                Dim RowMain As DataRow
                RowMain = rsMain.NewRow
                rsMain.Rows.Add(RowMain)
            End If
            Call FillRs()
            InsertUpdateRecord = dCommemoStockLost.InsertUpdateRecord(rsMain)
            ' Reading back after the save makes the properties match what was written. For
            ' example, an EntryTime of "abc", stored by FillRs as DBNull, comes back as Nothing.
            Call FillProperties()
            dCommemoStockLost = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Asks the data layer for the next auto number without touching rsMain or any property.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim dCommemoStockLost As New CBSData.dCommemoStockLost
        Try
            AutoNo = dCommemoStockLost.GetAutoNo()
        Catch ex As Exception

            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            dCommemoStockLost = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's list straight through. Clearing rsTemp in Finally does not affect
    ''' the caller, since Return has already taken the reference.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim dCommemoStockLost As CBSData.dCommemoStockLost
        Dim rsTemp As DataTable
        rsTemp = New DataTable
        Try
            dCommemoStockLost = New CBSData.dCommemoStockLost
            rsTemp = dCommemoStockLost.GetList()
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            dCommemoStockLost = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetList, forwarding the branch and the optional supervisor (0 when omitted)
    ''' to the data layer.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dCommemoStockLost As CBSData.dCommemoStockLost
        Dim rsTemp As DataTable
        rsTemp = New DataTable
        Try
            dCommemoStockLost = New CBSData.dCommemoStockLost
            rsTemp = dCommemoStockLost.GetListAuthorised(pBranchCode, pSpr)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            dCommemoStockLost = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises a loss entry. The order is fixed: the operator check, then saving the record,
    ''' and only after a good save the stock reduction and the debit/credit voucher pair. pSpr is
    ''' recorded as supervisor and also as operator on both vouchers. The voucher amount is pAmt
    ''' from the caller, not the record's Amount. Returns False with a "|"-terminated strError when
    ''' the record is missing or already authorised, the supervisor equals the entry operator, the
    ''' code is not in the master, a branch other than 9999 has no currency record, or the save
    ''' fails.
    ''' </summary>
    Public Function Pass(ByVal pAuto As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pAmt As Decimal, ByVal pBrCode As Integer) As Boolean
        Dim clsStockDt As New bCommemoStockDtl
        Dim clsBookMst As New bCommemoRativeMst
        Dim clsBranchWise As New bCurrWiseBranchDtl
        Try
            ' A missing record ends the call at the final Else with "Record Not Found|". Pass
            ' stays False because nothing assigns it on that path.
            If GetRecord(pAuto) = True Then
                ' SPR is set before the checks, so after a refusal the object still holds pSpr as
                ' its supervisor.
                Me.SPR = pSpr
                ' The operator check runs before the Authorised check. So when the entry operator
                ' calls Pass on an already authorised record, the result is the operator message.
                If Me.SPR = Me.OPR Then
                    strError = "Entry Operator and Authoriser can not be same|"
                    Exit Function
                ElseIf Me.Authorised = 1 Then
                    strError = "Record Already Authorised|"
                    Exit Function
                Else
                    ' These four values are only set in memory here. They reach the database only
                    ' if the master and branch lookups below succeed and the save runs.
                    Me.Authorised = 1
                    Me.AuthoTime = System.DateTime.Now
                    Me.AuthoNode = pTerminal
                    Me.Status = 0
                    Dim pCurr As String
                    Dim SbLgr As Double
                    Dim LostPlAcno As Double
                    ' If the master lookup fails, nothing is changed or saved and no vouchers
                    ' are posted.
                    If clsBookMst.GetRecordCode(CommemoCode.ToString.Trim, Nothing) = True Then
                        ' The master row supplies the currency for the branch lookup and the
                        ' account to debit (LostPLAcno). For branch 9999 it also supplies the
                        ' account to credit (BalanceGlAcno).
                        pCurr = clsBookMst.Currency.ToString.Trim
                        LostPlAcno = clsBookMst.LostPLAcno
                        SbLgr = clsBookMst.BalanceGlAcno
                    Else
                        strError = "Commemorative Code Not Found|"
                        Exit Function
                    End If
                    Dim BrInvAcNo As Double
                    ' For branch 9999 a missing currency record is tolerated, because BrInvAcNo is
                    ' used only for other branches; it then stays 0 and unused.
                    If clsBranchWise.GetRecord(BranchCode, pCurr) Then
                        BrInvAcNo = clsBranchWise.ReceivedGLACNO
                    ElseIf BranchCode <> 9999 Then
                        strError = "Branch Currency Record Not Found|"
                        Exit Function
                    End If
                    ' Stock and vouchers are posted only after this row is saved.
                    If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                        ' The quantity taken off stock is NoOfUnits, not pAmt. The return value is
                        ' not checked, and the voucher calls below signal failure only by
                        ' throwing.
                        Call UpdateHOStockDetail(BranchCode, CommemoCode, NoOfUnits)
                        ' Both helpers debit LostPlAcno. The credit goes to SbLgr for branch 9999
                        ' and to BrInvAcNo otherwise. Example: branch 12 with pAmt 500 debits
                        ' LostPlAcno 500 and credits that branch's ReceivedGLACNO 500.
                        If BranchCode = 9999 Then
                            Call GenerateCommemoStockHoLost(BranchCode, SbLgr, LostPlAcno, pSpr, pTerminal, pAmt)
                        Else
                            Call GenerateCommemoStockBrLost(BranchCode, BrInvAcNo, LostPlAcno, pSpr, pTerminal, pAmt)
                        End If
                        Pass = True
                    Else
                        strError = "Error While Passing The Record|"
                        Exit Function
                    End If
                End If
            Else
                strError = "Record Not Found|"
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the stock detail row for the code and branch through GetRecordTeller and moves pAmt
    ''' from Balance to Lost. For example, Lost 5 and Balance 20 with 3 units become Lost 8 and
    ''' Balance 17. When no row is found, nothing changes and the function still returns True.
    ''' </summary>
    Private Function UpdateHOStockDetail(ByVal lgBranchId As Integer, ByVal pCode As String, ByVal pAmt As Decimal) As Boolean
        Dim clsStkDt As New bCommemoStockDtl
        Try
            With clsStkDt
                If .GetRecordTeller(pCode, lgBranchId, 0, Nothing) = True Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Lost = .Lost + pAmt
                    .Balance = .Balance - pAmt
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                End If
            End With
            UpdateHOStockDetail = True

        Catch ex As Exception
                Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Posts a two-leg voucher for pAmt, debit first and credit second. lgOpr is both operator and
    ''' supervisor, and the terminal is both entry and authorisation node.
    ''' </summary>
    Private Function GenerateCommemoStockBrLost(ByVal lgBranchId As Integer, ByVal dblCrAcNo As Double, ByVal dblDrAcNo As Double, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal pAmt As Decimal) As Boolean
        Dim mlDailyTransactions As bDailyTransactions
        Dim mlngTrnSetNetRnn, mrstmp As Integer
        Try
            mlDailyTransactions = New bDailyTransactions
            With mlDailyTransactions
                .BranchCode = lgBranchId
                .AcNo = dblDrAcNo
                .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                .Amount = pAmt
                .TrnType = Enums.EnumClass.TransactionTypeEnum.GeneralTransaction
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = Enums.EnumClass.TransProcessEnum.Entry
                .EntryNode = lgTerminalNo
                .AuthorisationNode = lgTerminalNo
                .AuthorisationTime = System.DateTime.Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Stock Ho Lost:Acno #" & dblDrAcNo
                .VoucherType = Enums.EnumClass.VoucherTypesEnum.ServiceLogVch
                .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Commemorative
                ' ScrollID and TDBatchNumber start at 0 on the first leg; whatever values they
                ' hold after its insert are captured below.
                .TrnAuto = 0
                .ScrollID = 0
                .TDBatchNumber = 0
                Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                ' Copying these onto the credit leg gives both legs the same scroll and batch
                ' numbers, so the debit has to be inserted first.
                mlngTrnSetNetRnn = .ScrollID
                mrstmp = .TDBatchNumber
                ' Msg0265 is formatted with this voucher's TrnAuto, as read after the insert, and
                ' with pAmt.
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"
            End With
            mlDailyTransactions = Nothing
            ' A fresh object is used for the credit leg, so no field from the debit leg, such as
            ' its TrnAuto, carries over.
            mlDailyTransactions = New bDailyTransactions
            With mlDailyTransactions
                .BranchCode = lgBranchId
                .AcNo = dblCrAcNo
                .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                .Amount = pAmt
                .TrnType = Enums.EnumClass.TransactionTypeEnum.GeneralTransaction
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = Enums.EnumClass.TransProcessEnum.Entry
                .EntryNode = lgTerminalNo
                .AuthorisationNode = lgTerminalNo
                .AuthorisationTime = System.DateTime.Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Stock Ho Lost:Acno #" & dblCrAcNo
                .VoucherType = Enums.EnumClass.VoucherTypesEnum.ServiceLogVch
                .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Commemorative
                .TrnAuto = 0
                .ScrollID = mlngTrnSetNetRnn
                .TDBatchNumber = mrstmp
                Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"
            End With
            GenerateCommemoStockBrLost = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCommemoStockHoLost", gModuleName)
        Finally
            mlDailyTransactions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same two-leg posting as GenerateCommemoStockBrLost. Pass calls it only for branch 9999,
    ''' where the credit account is the master's BalanceGlAcno.
    ''' </summary>
    Private Function GenerateCommemoStockHoLost(ByVal lgBranchId As Integer, ByVal dblCrAcNo As Double, ByVal dblDrAcNo As Double, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal pAmt As Decimal) As Boolean
        Dim mlDailyTransactions As bDailyTransactions
        Dim mlngTrnSetNetRnn, mrstmp As Integer
        Try
            mlDailyTransactions = New bDailyTransactions
            With mlDailyTransactions
                .BranchCode = lgBranchId
                .AcNo = dblDrAcNo
                .CrDr = Enums.EnumClass.TransactionNatureEnum.Debit
                .Amount = pAmt
                .TrnType = Enums.EnumClass.TransactionTypeEnum.GeneralTransaction
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = Enums.EnumClass.TransProcessEnum.Entry
                .EntryNode = lgTerminalNo
                .AuthorisationNode = lgTerminalNo
                .AuthorisationTime = System.DateTime.Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Stock Ho Lost:Acno #" & dblDrAcNo
                .VoucherType = Enums.EnumClass.VoucherTypesEnum.ServiceLogVch
                .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Commemorative
                .TrnAuto = 0
                .ScrollID = 0
                .TDBatchNumber = 0
                Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                mlngTrnSetNetRnn = .ScrollID
                mrstmp = .TDBatchNumber
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"
            End With
            mlDailyTransactions = Nothing
            mlDailyTransactions = New bDailyTransactions
            With mlDailyTransactions
                .BranchCode = lgBranchId
                .AcNo = dblCrAcNo
                .CrDr = Enums.EnumClass.TransactionNatureEnum.Credit
                .Amount = pAmt
                .TrnType = Enums.EnumClass.TransactionTypeEnum.GeneralTransaction
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = Enums.EnumClass.TransProcessEnum.Entry
                .EntryNode = lgTerminalNo
                .AuthorisationNode = lgTerminalNo
                .AuthorisationTime = System.DateTime.Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Stock Ho Lost:Acno #" & dblCrAcNo
                .VoucherType = Enums.EnumClass.VoucherTypesEnum.ServiceLogVch
                .VoucherTakenFrom = Enums.EnumClass.ModuleTypesEnum.Commemorative
                .TrnAuto = 0
                .ScrollID = mlngTrnSetNetRnn
                .TDBatchNumber = mrstmp
                Call .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"
            End With
            GenerateCommemoStockHoLost = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCommemoStockHoLost", gModuleName)
        Finally
            mlDailyTransactions = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the record with pCode as its auto number and saves it as authorised with Status 9,
    ''' where Pass uses 0. Only the operator check gates it: Authorised is not tested, and no stock
    ''' or voucher change is made. Messages come from the Msg0026, Msg0027 and Msg0028 resources,
    ''' each followed by "|".
    ''' </summary>
    Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer) As Boolean
        Try
            If GetRecord(pCode) = True Then
                Me.SPR = pSpr
                If Me.SPR = Me.OPR Then
                    strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                Else
                    Me.Authorised = 1
                    Me.AuthoTime = System.DateTime.Now
                    Me.AuthoNode = pTerminal
                    Me.Status = 9
                    ' If the save fails, strError gets the Msg0027 text and Reject stays False.
                    If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                        Reject = True
                    Else
                        strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0027") & "|"
                        Exit Function
                    End If
                End If
            Else
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0028") & "|"
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

End Class
