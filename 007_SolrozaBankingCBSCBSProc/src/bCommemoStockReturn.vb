' Loads, saves, approves and rejects one commemorative-stock return record held in rsMain, a table
' whose row 0 FillProperties copies into the properties and FillRs copies back before a save.
' GetRecord reads the row through dCommemoStockReturn, and InsertUpdateRecord writes the
' properties to it, saves it and then reloads the properties from the saved row. Pass and Reject
' each load the record by number and refuse when the supervisor equals the entry operator. Then
' they mark it authorised and save it. Only Pass goes on to move unit counts between the
' head-office and branch stock rows and post a paired debit and credit voucher.
Imports System.Data.Common
Imports Microsoft.VisualBasic.Conversion
Imports System.Data.SqlClient
Imports iCBSCommon.Function.Functions
Imports iCBSCommon.Data.DataUpdate
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData



Public Class bCommemoStockReturn
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to every LANVOVEXError call in this class, together with the routine name, when an
    ''' exception is rethrown.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommemoStockReturn"
    '*************************************************************************************************
    'Object                 :bCommemoStockReturn.vb
    '*************************************************************************************************

    Public strError As String

    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Only row 0 is ever read
    ''' or written, so the properties always mirror that first row.
    ''' </summary>
    Private rsMain As DataTable

    Private mvarAuto As Integer
    Private mvarCommemoCode As String
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Typed Object so it can hold Nothing when the column is DBNull; FillRs hands it to
    ''' FormatDateForDB.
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
    ''' GenerateCommemoStockReturnHo appends one "|"-terminated line per voucher. Nothing here
    ''' resets it, so several Pass calls on one instance keep adding lines.
    ''' </summary>
    Public VoucherGenMsg As String


    '*** property for Auto ***
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    '*** property for CommemoCode ***
    Public Property CommemoCode() As String
        Get
            CommemoCode = mvarCommemoCode
        End Get
        Set(ByVal Value As String)
            mvarCommemoCode = Value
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
    '*** property for BranchCode ***
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    '*** property for TrnDate ***
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    '*** property for NoOfUnits ***
    Public Property NoOfUnits() As Integer
        Get
            NoOfUnits = mvarNoOfUnits
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfUnits = Value
        End Set
    End Property

    '*** property for OPR ***
    Public Property OPR() As Integer
        Get
            OPR = mvarOPR
        End Get
        Set(ByVal Value As Integer)
            mvarOPR = Value
        End Set
    End Property

    '*** property for EntryTime ***
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    '*** property for EntryNode ***
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    '*** property for SPR ***
    Public Property SPR() As Integer
        Get
            SPR = mvarSPR
        End Get
        Set(ByVal Value As Integer)
            mvarSPR = Value
        End Set
    End Property

    '*** property for AuthoTime ***
    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal Value As Object)
            mvarAuthoTime = Value
        End Set
    End Property

    '*** property for AuthoNode ***
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    '*** property for Authorised ***
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    '*** property for Status ***
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Requires rsMain to have at least one row, or the Rows(0) access throws and is rethrown
    ''' wrapped. DBNull becomes "" for the code, 0 for numbers and Nothing for the date and time
    ''' columns. The lowercase "opr" lookup finds the same column FillRs writes as "OPR", because
    ''' DataTable column lookup falls back to a case-insensitive match.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain
            CommemoCode = IIf(IsDBNull(rsTemp.Rows(0)("CommemoCode")), "", rsTemp.Rows(0)("CommemoCode"))
            BranchCode = IIf(IsDBNull(rsTemp.Rows(0)("BranchCode")), 0, rsTemp.Rows(0)("BranchCode"))
            TrnDate = IIf(IsDBNull(rsTemp.Rows(0)("TrnDate")), Nothing, rsTemp.Rows(0)("TrnDate"))
            NoOfUnits = IIf(IsDBNull(rsTemp.Rows(0)("NoOfUnits")), 0, rsTemp.Rows(0)("NoOfUnits"))
            Amount = IIf(IsDBNull(rsTemp.Rows(0)("Amount")), 0, rsTemp.Rows(0)("Amount"))
            OPR = IIf(IsDBNull(rsTemp.Rows(0)("opr")), 0, rsTemp.Rows(0)("opr"))
            EntryTime = IIf(IsDBNull(rsTemp.Rows(0)("EntryTime")), Nothing, rsTemp.Rows(0)("EntryTime"))
            EntryNode = IIf(IsDBNull(rsTemp.Rows(0)("EntryNode")), 0, rsTemp.Rows(0)("EntryNode"))
            SPR = IIf(IsDBNull(rsTemp.Rows(0)("SPR")), 0, rsTemp.Rows(0)("SPR"))
            AuthoTime = IIf(IsDBNull(rsTemp.Rows(0)("AuthoTime")), Nothing, rsTemp.Rows(0)("AuthoTime"))
            AuthoNode = IIf(IsDBNull(rsTemp.Rows(0)("AuthoNode")), 0, rsTemp.Rows(0)("AuthoNode"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0)("Authorised")), 0, rsTemp.Rows(0)("Authorised"))
            Status = IIf(IsDBNull(rsTemp.Rows(0)("Status")), 0, rsTemp.Rows(0)("Status"))
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties, writing every property into row 0 so the data layer can save the
    ''' whole row. Most IIf(x = 0, 0, x) forms simply store x. The exceptions are an empty
    ''' CommemoCode, which is stored as 0, and the two time columns.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain
            rsTemp.Rows(0)("CommemoCode") = IIf(CommemoCode = "", 0, CommemoCode)
            rsTemp.Rows(0)("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
            rsTemp.Rows(0)("TrnDate") = FormatDateForDB(TrnDate)
            rsTemp.Rows(0)("NoOfUnits") = IIf(NoOfUnits = 0, 0, NoOfUnits)
            rsTemp.Rows(0)("Amount") = IIf(Amount = 0, 0, Amount)
            rsTemp.Rows(0)("OPR") = IIf(OPR = 0, 0, OPR)
            ' A time is stored only when it is a real date. For example, Nothing, DBNull or the
            ' text "abc" all become DBNull, while Now is stored as is.
            rsTemp.Rows(0)("EntryTime") = IIf(IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse Not IsDate(EntryTime), System.DBNull.Value, EntryTime)
            rsTemp.Rows(0)("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
            rsTemp.Rows(0)("SPR") = IIf(SPR = 0, 0, SPR)
            rsTemp.Rows(0)("AuthoTime") = IIf(IsNothing(AuthoTime) OrElse IsDBNull(AuthoTime) OrElse Not IsDate(AuthoTime), System.DBNull.Value, AuthoTime)
            rsTemp.Rows(0)("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
            rsTemp.Rows(0)("Authorised") = IIf(Authorised = 0, 0, Authorised)
            rsTemp.Rows(0)("Status") = IIf(Status = 0, 0, Status)
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns, even an empty table, so
    ''' InsertUpdateRecord can reuse its columns. Returns True only when a row came back. On False
    ''' the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean


        Try
            Dim objData As New dCommemoStockReturn
            objData = New dCommemoStockReturn()
            rsMain = objData.GetRecord(pAuto, Nothing)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' For Update this relies on rsMain left by an earlier GetRecord. Without one, rsMain is
    ''' Nothing and FillRs throws. For Insert a fresh row is appended before the properties are
    ''' written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim objData = New dCommemoStockReturn()
        Try

            objData = New dCommemoStockReturn()
            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(0, Nothing) 'This statement is used to generate new dataset table 
                Dim drTemp As DataRow
                drTemp = rsMain.NewRow
                rsMain.Rows.Add(drTemp)

            End If
            ' Properties are the source of truth at save time: whatever callers set since
            ' GetRecord overwrites the row.
            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so they show whatever the row
            ' holds once the data layer has finished with it.
            Call FillProperties()
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's number straight through; neither rsMain nor the properties are
    ''' touched.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim objData = New dCommemoStockReturn()
        Try
            AutoNo = objData.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Thin pass-through to the data layer. Clearing the locals in Finally does not affect the
    ''' table already assigned as the result.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim rsTemp = New DataTable
        Dim objData As dCommemoStockReturn
        Try
            objData = New dCommemoStockReturn
            rsTemp = objData.GetList()
            GetList = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pSpr defaults to 0 and is forwarded unchanged together with the branch code.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsTemp = New DataTable
        Dim objData As dCommemoStockReturn
        Try
            objData = New dCommemoStockReturn
            rsTemp = objData.GetListAuthorised(pBranchCode, pSpr)
            GetListAuthorised = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves a return. Returns True only when the record is saved; otherwise returns False with
    ''' the reason in strError, each message ending in "|". Stock balances and both ledger entries
    ''' are written only after the record is saved.
    ''' </summary>
    Public Function Pass(ByVal pAuto As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer, ByVal pAmt As Decimal, ByVal pBrCode As Int32) As Boolean
        
        ' bDtl is never used in this method; stock rows are handled through UpdateHOStockDetail
        ' and UpdateBrStockDetail instead.
        Dim bDtl As New bCommemoStockDtl
        Dim bMst As New bCommemoRativeMst
        Dim Currency As String = ""
        Dim GlAcno As Double
        Dim SalUpBr_Account As Double
        Dim BranchObj As New bCurrWiseBranchDtl


        Try
            If GetRecord(pAuto) Then
                ' SPR is set before the check so the supervisor is compared with the stored entry
                ' operator. For example, OPR = 5 and pSpr = 5 gives the "can not be same" message
                ' and False.
                SPR = pSpr
                

                If SPR = OPR Then
                    strError = "Entry Operator and Authoriser can not be same" & "|"
                ElseIf Authorised = 1 Then
                    strError = "Record Already Authorised" & "|"
                Else
                    ' These values change only the in-memory properties. If either lookup below
                    ' fails, Pass returns False without saving, but the object still shows
                    ' Authorised = 1.
                    Authorised = 1
                    AuthoTime = Now
                    AuthoNode = pTerminal
                    Status = 0
                    
                    ' When the code has no master record, nothing is posted and strError is set.
                    If bMst.GetRecordCode(Me.CommemoCode.ToString.Trim) Then
                        Currency = bMst.Currency.ToString.Trim
                        ' The master's balance GL account becomes the debit side of the vouchers
                        ' posted below.
                        GlAcno = bMst.BalanceGlAcno
                    Else
                        strError = "Commemorative Master Record Not Found" & "|"
                        Return False
                    End If


                    ' When this lookup finds nothing, nothing is posted and strError is set.
                    If BranchObj.GetRecord(BranchCode, Currency) Then
                        ' The branch's received GL account for this currency becomes the credit
                        ' side of the vouchers.
                        SalUpBr_Account = BranchObj.ReceivedGLACNO
                    Else
                        strError = "Branch Currency Record Not Found" & "|"
                        Return False
                    End If
               
                    ' Stock and vouchers are posted only after this row is saved.
                    If InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                        ' Head office, identified by pBrCode, gains NoOfUnits in Received and
                        ' Balance, while the record's own branch gains them in Issue and loses
                        ' them from Balance. For example, with 10 units, HO balance 100 becomes
                        ' 110 and branch balance 40 becomes 30.
                        Call UpdateHOStockDetail(pBrCode, Me.CommemoCode, Me.NoOfUnits)
                        Call UpdateBrStockDetail(Me.BranchCode, Me.CommemoCode, Me.NoOfUnits)

                        ' The vouchers use pAmt from the caller, not the record's Amount property,
                        ' and both are booked under the record's branch.
                        Call GenerateCommemoStockReturnHo(Me.BranchCode, SalUpBr_Account, GlAcno, pSpr, pTerminal, pAmt)
                        Pass = True
                    Else
                        strError = "Error While Passing The Record" & "|"
                    End If

                End If
            Else
                strError = "Record Not Found" & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the stock row for this code and branch. When none exists nothing is changed and
    ''' True is still returned. pAmt receives the unit count from Pass and is added to both Received
    ''' and Balance.
    ''' </summary>
    Private Function UpdateHOStockDetail(ByVal lgBranchId As Int32, ByVal pCode As String, ByVal pAmt As Decimal) As Boolean

        Dim bHOCommemoStockDtl As New bCommemoStockDtl
        Try
            Dim bRStockDtl = bHOCommemoStockDtl
            With bRStockDtl
                If bRStockDtl.GetRecordTeller(pCode, lgBranchId, 0, Nothing) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Received = .Received + pAmt
                    .Balance = .Balance + pAmt
                    Call .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With
            UpdateHOStockDetail = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)

        End Try

    End Function
    ''' <summary>
    ''' Same lookup as UpdateHOStockDetail but for the sending branch: units are added to Issue and
    ''' taken from Balance, so Balance can go below zero if it held fewer units.
    ''' </summary>
    Private Function UpdateBrStockDetail(ByVal lgBranchId As Int32, ByVal pCode As String, ByVal pAmt As Decimal) As Boolean

        Dim bBrCommemoStockDtl As New bCommemoStockDtl
        Try
            Dim bRStockDtl = bBrCommemoStockDtl
            With bRStockDtl
                If bRStockDtl.GetRecordTeller(pCode, lgBranchId, 0, Nothing) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Issue = .Issue + pAmt
                    .Balance = .Balance - pAmt
                    Call .InsertUpdateRecord(DataUpdateEnum.Update)
                End If
            End With
            UpdateBrStockDetail = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)

        End Try

    End Function
    ''' <summary>
    ''' Posts two transactions of equal amount on one branch: a debit to dblDrAcNo, then a credit to
    ''' dblCrAcNo. lgOpr is recorded as both operator and supervisor, and lgTerminalNo as both entry
    ''' and authorisation node.
    ''' </summary>
    Private Function GenerateCommemoStockReturnHo(ByVal lgBranchId As Int32, _
                                              ByVal dblCrAcNo As Double, _
                                              ByVal dblDrAcNo As Double, _
                                              ByVal lgOpr As Integer, _
                                              ByVal lgTerminalNo As Integer, _
                                              ByVal pAmt As Decimal) As Boolean
        Dim dailyTxn As bDailyTransactions
        Dim iScrollID As Integer
        Dim iTellerBatchDailyTxn As Integer

        Try
            dailyTxn = New bDailyTransactions
            With dailyTxn
                .BranchCode = lgBranchId
                .AcNo = dblDrAcNo
                .CrDr = TransactionNatureEnum.DebitWithdraw
                .Amount = pAmt
                .TrnType = 3
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = TransProcessEnum.TPE_MANUAL
                .EntryNode = lgTerminalNo
                .AuthorisationNode = lgTerminalNo
                .AuthorisationTime = Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Stock Return To Ho:Acno #" & dblDrAcNo
                .VoucherType = VoucherTypesEnum.VT_COMMEMORATIVE_ISSUE_RETURN_HO
                .VoucherTakenFrom = ModuleTypesEnum.MT_COMMEMO_STOCK_RETURN
                ' TrnAuto, ScrollID and TDBatchNumber start at 0 on the debit leg; their values
                ' after the insert are what the credit leg and the message use.
                .TrnAuto = 0
                .ScrollID = 0
                .TDBatchNumber = 0
                Call .InsertUpdateRecord(DataUpdateEnum.Insert)
                ' Whatever ScrollID and TDBatchNumber hold after the debit insert are copied onto
                ' the credit leg, so both legs carry the same scroll and batch numbers.
                iScrollID = .ScrollID
                iTellerBatchDailyTxn = .TDBatchNumber
                ' Each leg adds one formatted line showing its TrnAuto and the amount.
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"
            End With
            dailyTxn = Nothing

            dailyTxn = New bDailyTransactions
            With dailyTxn
                .BranchCode = lgBranchId
                .AcNo = dblCrAcNo
                .CrDr = TransactionNatureEnum.CreditDeposit
                .Amount = pAmt
                .TrnType = 3
                .OperatorID = lgOpr
                .Supervisor = lgOpr
                .TrnProcessType = TransProcessEnum.TPE_MANUAL
                .EntryNode = lgTerminalNo
                .AuthorisationNode = lgTerminalNo
                .AuthorisationTime = Now
                .ActualCharge = pAmt
                .Particulars = "Commemorative Return To Ho:Acno #" & dblCrAcNo
                .VoucherType = VoucherTypesEnum.VT_COMMEMORATIVE_ISSUE_RETURN_HO
                .VoucherTakenFrom = ModuleTypesEnum.MT_COMMEMO_STOCK_RETURN
                .TrnAuto = 0
                ' Reusing the debit leg's numbers here, instead of 0, ties this credit to the
                ' debit posted above.
                .ScrollID = iScrollID
                .TDBatchNumber = iTellerBatchDailyTxn
                Call .InsertUpdateRecord(DataUpdateEnum.Insert)
                VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt) & "|"
            End With

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateCommemoStockReturnHo", gModuleName)
        Finally
            dailyTxn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pCode is the record number passed to GetRecord. Unlike Pass, it only checks operator against
    ''' supervisor; it needs no master or branch lookup and moves no stock or vouchers.
    ''' </summary>
    Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Integer, ByVal pTerminal As Integer) As Boolean

        Try

            If GetRecord(pCode) Then
                SPR = pSpr
                If SPR = OPR Then
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0026") & "|"
                Else
                    Authorised = 1
                    AuthoTime = Now
                    AuthoNode = pTerminal
                    ' Status 9 together with Authorised = 1 marks the record as rejected, whereas
                    ' Pass saves Status 0.
                    Status = 9
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        Reject = True
                    Else
                        ' Messages here come from the common resource file, not the literal
                        ' strings Pass uses, but they end in "|" the same way.
                        strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0027") & "|"
                    End If
                End If
            Else
                strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function
End Class
