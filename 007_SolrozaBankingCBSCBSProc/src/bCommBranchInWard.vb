' Records commemorative stock received at a branch: it loads and saves one inward record and
' authorises or rejects it. The shared state is the DataTable in rsMain. GetRecord fills it and
' copies row 0 into the properties, FillRs copies the properties back, and InsertUpdateRecord
' hands the table to the CBSData layer. Pass and PassTeller each reload the record, check the
' operator and the lookup rows, adjust stock counts, post a pair of daily-transaction entries, and
' then save the record as authorised. Failures that are not exceptions return False and leave a
' message ending in "|" in strError.
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCommBranchInWard
    Inherits BusinessCommon
    ''' <summary>
    ''' Every LANVOVEXError call in the class receives this name, so rethrown exceptions identify
    ''' this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommBranchInWard"
    ''' <summary>
    ''' Pass, PassTeller and Reject assign this message, without appending, just before returning
    ''' False. Only the latest failure survives, and each message ends with "|".
    ''' </summary>
    Public strError As String

    ''' <summary>
    ''' Holds the table from the last GetRecord. FillProperties and FillRs touch only Rows(0).
    ''' Update modes other than Insert therefore need a successful GetRecord first, or Rows(0) will
    ''' not exist.
    ''' </summary>
    Dim rsMain As DataTable
    Dim mvarAuto As Integer 'local copy
    Dim mvarCommemoCode As String 'local copy
    Dim mvarBranchCode As Integer 'local copy
    Dim mvarNoOfUnits As Integer 'local copy
    Dim mvarDespatchBy As Integer 'local copy
    Dim mvarDespatchDate As Object 'local copy
    Dim mvarEntryTime As Object 'local copy
    Dim mvarEntryNode As Integer 'local copy
    Dim mvarSPR As Integer 'local copy
    Dim mvarAuthoTime As Object 'local copy
    Dim mvarAuthoNode As Integer 'local copy
    Dim mvarAuthorised As Integer 'local copy
    Dim mvarStatus As Integer 'local copy
    ''' <summary>
    ''' Each voucher entry posted by the two Generate methods appends one formatted message plus
    ''' "|". The field is only appended to here, so messages from several passes on the same
    ''' instance accumulate.
    ''' </summary>
    Public VoucherGenMsg As String
    Dim mvarTellerCode As Integer
    Dim mvarIndicator As Integer

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property CommemoCode() As String
        Get
            CommemoCode = mvarCommemoCode
        End Get
        Set(value As String)
            mvarCommemoCode = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property NoOfUnits() As Integer
        Get
            NoOfUnits = mvarNoOfUnits
        End Get
        Set(value As Integer)
            mvarNoOfUnits = value
        End Set
    End Property
    Public Property DespatchBy() As Integer
        Get
            DespatchBy = mvarDespatchBy
        End Get
        Set(value As Integer)
            mvarDespatchBy = value
        End Set
    End Property

    Public Property DespatchDate() As Object
        Get
            DespatchDate = mvarDespatchDate
        End Get
        Set(value As Object)
            mvarDespatchDate = value
        End Set
    End Property

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(value As Object)
            mvarEntryTime = value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Public Property SPR() As Integer
        Get
            SPR = mvarSPR
        End Get
        Set(value As Integer)
            mvarSPR = value
        End Set
    End Property

    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(value As Object)
            mvarAuthoTime = value
        End Set
    End Property
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(value As Integer)
            mvarAuthoNode = value
        End Set
    End Property
    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(value As Integer)
            mvarAuthorised = value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(value As Integer)
            mvarStatus = value
        End Set
    End Property
    Public Property TellerCode() As Integer
        Get
            TellerCode = mvarTellerCode
        End Get
        Set(value As Integer)
            mvarTellerCode = value
        End Set
    End Property
    Public Property Indicator() As Integer
        Get
            Indicator = mvarIndicator
        End Get
        Set(value As Integer)
            mvarIndicator = value
        End Set
    End Property


    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties through their setters. Callers must make sure
    ''' at least one row exists; GetRecord checks Rows.Count before calling, and InsertUpdateRecord
    ''' calls it after the save. Auto is not read from the row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' DBNull columns become "" for the code, 0 for integer columns and Nothing for the
                ' date-time columns. Non-null values are converted implicitly by the Integer or
                ' String setter.
                CommemoCode = IIf(IsDBNull(.Rows(0)("CommemoCode")), "", .Rows(0)("CommemoCode"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                NoOfUnits = IIf(IsDBNull(.Rows(0)("NoOfUnits")), 0, .Rows(0)("NoOfUnits"))
                DespatchBy = IIf(IsDBNull(.Rows(0)("DespatchBy")), 0, .Rows(0)("DespatchBy"))
                DespatchDate = IIf(IsDBNull(.Rows(0)("DespatchDate")), Nothing, .Rows(0)("DespatchDate"))
                EntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), Nothing, .Rows(0)("EntryTime"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                SPR = IIf(IsDBNull(.Rows(0)("SPR")), 0, .Rows(0)("SPR"))
                AuthoTime = IIf(IsDBNull(.Rows(0)("AuthoTime")), Nothing, .Rows(0)("AuthoTime"))
                AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                TellerCode = IIf(IsDBNull(.Rows(0)("TellerCode")), 0, .Rows(0)("TellerCode"))
                Indicator = IIf(IsDBNull(.Rows(0)("Indicator")), 0, .Rows(0)("Indicator"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Writes the properties back into Rows(0) of rsMain, the reverse of FillProperties. Auto is
    ''' not written. An exception from a missing row or column is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillRs()
        Try
            'Write the properties to the recordset
            With rsMain
                ' An empty CommemoCode is stored as 0 instead of as a string.
                .Rows(0)("CommemoCode") = IIf(CommemoCode = "", 0, CommemoCode)
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0)("NoOfUnits") = IIf(NoOfUnits = 0, 0, NoOfUnits)
                .Rows(0)("DespatchBy") = IIf(DespatchBy = 0, 0, DespatchBy)
                ' A date property that is Nothing, DBNull or not parseable by IsDate is stored as
                ' DBNull. For example, DespatchDate = "abc" becomes DBNull, while a Date value
                ' from Now is stored as is.
                .Rows(0)("DespatchDate") = IIf(IsNothing(DespatchDate) OrElse IsDBNull(DespatchDate) OrElse Not IsDate(DespatchDate), DBNull.Value, DespatchDate)
                .Rows(0)("EntryTime") = IIf(IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse Not IsDate(EntryTime), DBNull.Value, EntryTime)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0)("SPR") = IIf(SPR = 0, 0, SPR)
                .Rows(0)("AuthoTime") = IIf(IsNothing(AuthoTime) OrElse IsDBNull(AuthoTime) OrElse Not IsDate(AuthoTime), DBNull.Value, AuthoTime)
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
                .Rows(0)("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                .Rows(0)("TellerCode") = IIf(TellerCode = 0, 0, TellerCode)
                .Rows(0)("Indicator") = IIf(Indicator = 0, 0, Indicator)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record with the given auto number into rsMain and the properties. It returns True
    ''' only when the data layer returned a non-empty table. On False, the properties keep whatever
    ''' values they held before the call.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim db As New CBSData.dCommBranchInWard
            db = New CBSData.dCommBranchInWard
            ' rsMain is replaced even when the result is empty or Nothing. A later FillRs
            ' therefore works on this table, not on one loaded earlier.
            rsMain = db.GetRecord(pAuto)
            GetRecord = False
            If Not rsMain Is Nothing Then
                ' An empty table returns False without calling FillProperties, so caller-set
                ' properties are not overwritten.
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            db = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves rsMain through the data layer and returns its result. In Insert mode it first builds a
    ''' table with a fresh row. In any other mode it saves the row already loaded by GetRecord,
    ''' after copying the current properties into it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim db As New CBSData.dCommBranchInWard
        Dim blnVal As Boolean
        Try
            db = New CBSData.dCommBranchInWard
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable()
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Loading auto number 0 supplies a table with the right columns for the new row.
                ' If that lookup does find a row, FillProperties overwrites the caller's
                ' properties with it. FillRs then writes to that existing Rows(0), not to the row
                ' added next.
                GetRecord(0, dt:=Nothing)
                Dim drMain As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drMain)
            End If

            ' The properties are copied into the row here, so any changes the caller made after
            ' GetRecord are what get saved.
            Call FillRs()
            blnVal = db.InsertUpdateRecord(rsMain)

            ' Re-reads Rows(0) after the save, so the properties reflect the row as the data layer
            ' left it.
            Call FillProperties()

            db = Nothing
            InsertUpdateRecord = blnVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes through the next auto number from the data layer. Exceptions are rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim db As New CBSData.dCommBranchInWard
        Try
            AutoNo = db.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dt As New DataTable
        Dim db As CBSData.dCommBranchInWard
        Try
            db = New CBSData.dCommBranchInWard
            dt = db.GetList
            ' Return captures the table reference before the Finally block runs, so clearing dt
            ' there does not affect what the caller receives.
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's authorised list for a branch. pSpr defaults to 0 and is passed
    ''' through unchanged. An exception is reported under the name "GetList".
    ''' </summary>
    Public Function GetListAuthorised(pBranchCode As Integer, Optional pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim db As CBSData.dCommBranchInWard
        Try
            db = New CBSData.dCommBranchInWard
            dt = db.GetListAuthorised(pBranchCode, pSpr)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises an inward record. The record's stock moves out of the pBrCode row and into the
    ''' record's own branch row, and two voucher entries of pAmt are posted under pBrCode. Every
    ''' early exit leaves the result at its default of False.
    ''' </summary>
    Public Function Pass(pAuto As Integer, ByRef pSpr As Integer, pTerminal As Integer, pAmt As Decimal, pBrCode As Integer) As Boolean
        Dim bCommemoStockDtl As New bCommemoStockDtl
        Dim bCommemoRativeMst As New bCommemoRativeMst
        Dim bCurrWiseBranchDtl As New bCurrWiseBranchDtl
        Dim dblCrAcNo As Double
        Dim dblDrAcNo As Double
        Dim lgCurrencyType As String
        Try
            ' Reloading here makes the checks below use the stored values, not whatever the caller
            ' left in the properties.
            If GetRecord(pAuto, Nothing) Then
                SPR = pSpr
                ' The authoriser must differ from the operator who despatched the record. For
                ' example, pSpr 12 with DespatchBy 12 is refused, and nothing is changed.
                If SPR = DespatchBy Then
                    strError = "Entry Operator and Authoriser can not be same" & "|"
                    Exit Function
                End If
                ' Authorising a second time is refused before any stock or voucher is touched.
                If Authorised = 1 Then
                    strError = "Record Already Authorised" & "|"
                    Exit Function
                End If

                ' These values live only in the properties until InsertUpdateRecord saves them at
                ' the end. An early exit below therefore leaves the stored record unchanged.
                Authorised = 1
                AuthoTime = Now
                AuthoNode = pTerminal
                Status = 0
                ' If the commemorative master or the branch currency row is not found, nothing is
                ' posted and strError is set.
                If bCommemoRativeMst.GetRecordCode(CommemoCode.ToString.Trim) Then
                    ' The master record supplies both the debit GL account and the currency. The
                    ' currency then selects the branch-currency row used for the credit account.
                    dblDrAcNo = bCommemoRativeMst.BalanceGlAcno
                    lgCurrencyType = bCommemoRativeMst.Currency.ToString.Trim
                Else
                    strError = "Commemorative Master Record Not Found" & "|"
                    Exit Function
                End If

                ' The credit account comes from the receiving branch's row for that currency.
                If bCurrWiseBranchDtl.GetRecord(BranchCode, lgCurrencyType) Then
                    dblCrAcNo = bCurrWiseBranchDtl.ReceivedGLACNO
                Else
                    strError = "Branch Currency Record Not Found" & "|"
                    Exit Function
                End If

                ' The stock writes and the voucher postings all run before the inward record
                ' itself is saved. NoOfUnits is passed as the Decimal quantity parameter of both
                ' stock methods.
                Call UpdateHOStockDetail(pBrCode, CommemoCode, NoOfUnits)
                Call UpdateBRStockDetail(BranchCode, CommemoCode, NoOfUnits)
                Call GenerateCommemoStockBranchInWardVoucher(pBrCode, dblCrAcNo, dblDrAcNo, pSpr, pTerminal, pAmt)

                ' Saving with AuthoriseRecord keeps the existing row in rsMain, loaded by
                ' GetRecord above, and writes the authorisation fields set earlier.
                If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then
                    Pass = True
                    Exit Function
                Else
                    strError = "Error While Passing The Record" & "|"
                    Exit Function
                End If

            Else
                strError = "Record Not Found" & "|"
                Exit Function

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Marks a record as rejected. It uses the same operator check as Pass, but does not check
    ''' Authorised and does no stock or voucher work. Its messages come from the common resource
    ''' file rather than literal text.
    ''' </summary>
    Public Function Reject(ByVal pCode As Integer, ByRef pSpr As Integer, pTerminal As Integer) As Boolean
        Try
            If GetRecord(pCode, Nothing) Then
                SPR = pSpr
                If SPR = DespatchBy Then
                    strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0026") & "|"
                    Exit Function
                End If
                Authorised = 1
                AuthoTime = Now
                AuthoNode = pTerminal
                ' Status 9 with Authorised = 1 distinguishes a rejected record from a passed one,
                ' which has Status 0.
                Status = 9
                If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then
                    Reject = True
                    Exit Function
                Else
                    strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0027") & "|"
                    Exit Function
                End If
            Else
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0028") & "|"
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Takes units out of stock: if a stock row exists for the code, branch and teller 0, Issue
    ''' rises and Balance falls by pAmt. For example, Issue 0 and Balance 100 with pAmt 10 become
    ''' Issue 10 and Balance 90. When no row exists, nothing is written, and True is still returned.
    ''' </summary>
    Private Function UpdateHOStockDetail(lgBranchId As Integer, pCode As String, pAmt As Decimal) As Boolean
        Dim bCommemoStockDtl As New bCommemoStockDtl
        Try
            With bCommemoStockDtl
                If .GetRecordTeller(pCode, lgBranchId, 0) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Issue = .Issue + pAmt
                    .Balance = .Balance - pAmt
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If

            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Adds units to stock for the code, branch and teller 0. For example, with pAmt 10, an
    ''' existing row with Received 5 and Balance 5 becomes Received 15 and Balance 15.
    ''' </summary>
    Private Function UpdateBRStockDetail(lgBranchId As Integer, pCode As String, pAmt As Decimal) As Boolean
        Dim bCommemoStockDtl As New bCommemoStockDtl
        Try
            With bCommemoStockDtl
                If .GetRecordTeller(pCode, lgBranchId, 0) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Received = .Received + pAmt
                    .Balance = .Balance + pAmt
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                Else
                    ' With no existing row, a new one is inserted whose Received and Balance both
                    ' equal pAmt, for example 10 and 10.
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Received = pAmt
                    .Balance = pAmt
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Posts two daily-transaction entries of pAmt: the first to the debit account and the second
    ''' to the credit account. The second carries the scroll and batch numbers read back from the
    ''' first. One TrnAuto message per entry is appended to VoucherGenMsg, and any exception is
    ''' rethrown through LANVOVEXError.
    ''' </summary>
    Private Function GenerateCommemoStockBranchInWardVoucher(ByVal lgBranchId As Integer, ByVal dblCrAcNo As Double, ByVal dblDrAcNo As Double, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, pAmt As Decimal) As Boolean
        Dim bDailyTransactions As bDailyTransactions
        '-----------------------------13th Apr 2011---------------------------------------
        Dim lgScrollID As Integer
        Dim lgTDBatchNo As Integer

        Try
            Try
                bDailyTransactions = New bDailyTransactions
                With bDailyTransactions
                    .BranchCode = lgBranchId
                    ' The Particulars text includes the account number of the entry it describes,
                    ' not a branch number.
                    .AcNo = dblDrAcNo
                    .CrDr = TransactionNatureEnum.Local_Cheque_Issue
                    .Amount = pAmt
                    .TrnType = VoucherTypesEnum.Voucher
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .TrnProcessType = TransProcessEnum.CashBased
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = pAmt
                    .Particulars = "Commemorative Despatch To Branch #" & dblDrAcNo
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.CommemoriveDespatchReceipt
                    .VoucherTakenFrom = ModuleTypesEnum.CommemoriveSales
                    .TrnAuto = Nothing

                    '--------------------------13th Apr 2011-------------------------------
                    .ScrollID = 0
                    .TDBatchNumber = 0

                    ' Each entry is inserted with TrnAuto 0. The value read back from the object
                    ' after the insert is what goes into the message.
                    .TrnAuto = 0
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    VoucherGenMsg = VoucherGenMsg & (String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt)) & "|"


                    '----------------------------13th Apr 2011-----------------------------
                    lgScrollID = .ScrollID
                    ' ScrollID and TDBatchNumber are read from the first entry after its insert.
                    ' The second entry is then given the same values, so the pair stays linked.
                    lgTDBatchNo = .TDBatchNumber

                End With
                bDailyTransactions = Nothing

                ' A new object is created for the second entry, so no field from the first one
                ' carries over except those copied explicitly.
                bDailyTransactions = New bDailyTransactions
                With bDailyTransactions
                    .BranchCode = lgBranchId
                    .AcNo = dblCrAcNo
                    .CrDr = TransactionNatureEnum.Cheque_Returned
                    .Amount = pAmt
                    .TrnType = VoucherTypesEnum.Voucher
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .TrnProcessType = TransProcessEnum.CashBased
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = pAmt
                    .Particulars = "Commemorative Despatch To Branch #" & dblCrAcNo
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.CommemoriveDespatchReceipt
                    .VoucherTakenFrom = ModuleTypesEnum.CommemoriveSales
                    .TrnAuto = Nothing
                    '----------------------------13th Apr 2011-----------------------------
                    .ScrollID = lgScrollID
                    ' The second entry takes the first entry's scroll and batch numbers rather
                    ' than 0.
                    .TDBatchNumber = lgTDBatchNo
                    .TrnAuto = 0

                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    VoucherGenMsg = VoucherGenMsg & (String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt)) & "|"
                End With
                bDailyTransactions = Nothing

                Return True
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GenerateCommemoStockBranchInWardVoucher", gModuleName)
            End Try
        Finally
            ' The reference is cleared whether the postings succeed or throw.
            bDailyTransactions = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Authorises an inward record against a teller. The teller's stock row is reduced, and the two
    ''' voucher entries debit the teller's GL account and credit the branch received account. Both
    ''' entries are posted under the record's own BranchCode. Operator, already-authorised and
    ''' lookup failures exit early with strError set and a result of False.
    ''' </summary>
    Public Function PassTeller(pAuto As Integer, ByRef pSpr As Integer, pTerminal As Integer, pAmt As Decimal, pTellerCode As Integer) As Boolean
        Dim bCommemoStockDtl As New bCommemoStockDtl
        Dim bCommemoRativeMst As New bCommemoRativeMst
        Dim bCashierAccounts As New bCashierAccounts
        Dim bCurrWiseBranchDtl As New bCurrWiseBranchDtl
        Dim dblCrAcNo As Double
        Dim dblDrAcNo As Double
        Dim lgCurrencyType As String
        Try
            If GetRecord(pAuto, Nothing) Then
                SPR = pSpr
                If SPR = DespatchBy Then
                    strError = "Entry Operator and Authoriser can not be same" & "|"
                    Exit Function
                End If
                If Authorised = 1 Then
                    strError = "Record Already Authorised" & "|"
                    Exit Function
                End If

                Authorised = 1
                AuthoTime = Now
                AuthoNode = pTerminal
                Status = 0
                If bCommemoRativeMst.GetRecordCode(CommemoCode.ToString.Trim) Then
                    lgCurrencyType = bCommemoRativeMst.Currency.ToString.Trim
                Else
                    strError = "Commemorative Master Record Not Found" & "|"
                    Exit Function
                End If
                ' If either lookup fails, nothing is posted and strError is set.
                If bCashierAccounts.GetRecord(BranchCode, pTellerCode, lgCurrencyType) Then
                    ' The debit account is the teller's GL account for the record's branch, the
                    ' given teller and the currency from the master.
                    dblDrAcNo = bCashierAccounts.TellerGLAcNo
                Else
                    strError = "Cashier Account Record Not Found" & "|"
                    Exit Function
                End If

                If bCurrWiseBranchDtl.GetRecord(BranchCode, lgCurrencyType) Then
                    dblCrAcNo = bCurrWiseBranchDtl.ReceivedGLACNO
                Else
                    strError = "Branch Currency Record Not Found" & "|"
                    Exit Function
                End If

                ' Only the teller's row is reduced here; no other stock row is credited in this
                ' path. Any exception from this method is reported under the name "Pass".
                Call UpdateTellerBrStockDetail(BranchCode, CommemoCode, NoOfUnits, pTellerCode)
                ' The branch passed is the record's BranchCode, whereas Pass posts under its
                ' pBrCode argument.
                Call GenerateCommemoStockIssueToBranchVoucher(BranchCode, dblCrAcNo, dblDrAcNo, pSpr, pTerminal, pAmt)

                If InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord) Then
                    PassTeller = True
                    Exit Function
                Else
                    strError = "Error While Passing The Record" & "|"
                    Exit Function
                End If

            Else
                strError = "Record Not Found" & "|"
                Exit Function

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reduces the stock row for the code, branch and teller: Issue rises and Balance falls by
    ''' pAmt. If no such row exists, nothing is inserted, and True is still returned.
    ''' </summary>
    Private Function UpdateTellerBrStockDetail(lgBranchId As Integer, pCode As String, pAmt As Decimal, pTeller As Integer) As Boolean
        Dim bCommemoStockDtl As New bCommemoStockDtl
        Try
            With bCommemoStockDtl
                If .GetRecordTeller(pCode, lgBranchId, pTeller) Then
                    .CommemoCode = pCode
                    .BranchCode = lgBranchId
                    .Issue = .Issue + pAmt
                    .Balance = .Balance - pAmt
                    .InsertUpdateRecord(DataUpdateEnum.AuthoriseRecord)
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's teller list for a branch, with pSpr passed through unchanged.
    ''' Returning before Finally keeps the table for the caller.
    ''' </summary>
    Public Function GetTellerListAuthorised(pBranchCode As Integer, Optional pSpr As Integer = 0) As DataTable
        Dim dt As New DataTable
        Dim db As CBSData.dCommBranchInWard
        Try
            db = New CBSData.dCommBranchInWard
            dt = db.GetTellerListAuthorised(pBranchCode, pSpr)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same two-entry posting as GenerateCommemoStockBranchInWardVoucher, with different
    ''' Particulars text. The second entry reuses the scroll and batch numbers read back from the
    ''' first. Exceptions are reported under the other method's name.
    ''' </summary>
    Private Function GenerateCommemoStockIssueToBranchVoucher(ByVal lgBranchId As Integer, ByVal dblCrAcNo As Double, ByVal dblDrAcNo As Double, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, pAmt As Decimal) As Boolean
        Dim bDailyTransactions As bDailyTransactions
        '-----------------------------13th Apr 2011---------------------------------------
        Dim lgScrollID As Integer
        Dim lgTDBatchNo As Integer

        Try
            Try
                bDailyTransactions = New bDailyTransactions
                With bDailyTransactions
                    .BranchCode = lgBranchId
                    .AcNo = dblDrAcNo
                    .CrDr = TransactionNatureEnum.Local_Cheque_Issue
                    .Amount = pAmt
                    .TrnType = VoucherTypesEnum.Voucher
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .TrnProcessType = TransProcessEnum.CashBased
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = pAmt
                    ' The Particulars text ends with the number of the account being posted.
                    .Particulars = "Commemorative Isuue To Branch #" & dblDrAcNo
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.CommemoriveDespatchReceipt
                    .VoucherTakenFrom = ModuleTypesEnum.CommemoriveSales
                    .TrnAuto = Nothing

                    '--------------------------13th Apr 2011-------------------------------
                    .ScrollID = 0
                    .TDBatchNumber = 0

                    .TrnAuto = 0
                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    VoucherGenMsg = VoucherGenMsg & (String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt)) & "|"


                    '----------------------------13th Apr 2011-----------------------------
                    lgScrollID = .ScrollID
                    lgTDBatchNo = .TDBatchNumber

                End With
                bDailyTransactions = Nothing

                bDailyTransactions = New bDailyTransactions
                With bDailyTransactions
                    .BranchCode = lgBranchId
                    .AcNo = dblCrAcNo
                    .CrDr = TransactionNatureEnum.Cheque_Returned
                    .Amount = pAmt
                    .TrnType = VoucherTypesEnum.Voucher
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .TrnProcessType = TransProcessEnum.CashBased
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = pAmt
                    .Particulars = "Commemorative Isuue  To Branch #" & dblCrAcNo
                    .VoucherType = Enums.EnumClass.VoucherTypesEnum.CommemoriveDespatchReceipt
                    .VoucherTakenFrom = ModuleTypesEnum.CommemoriveSales
                    .TrnAuto = Nothing
                    '----------------------------13th Apr 2011-----------------------------
                    .ScrollID = lgScrollID
                    ' Copying the first entry's scroll and batch numbers ties the two entries
                    ' together.
                    .TDBatchNumber = lgTDBatchNo
                    .TrnAuto = 0

                    .InsertUpdateRecord(DataUpdateEnum.Insert)

                    VoucherGenMsg = VoucherGenMsg & (String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, pAmt)) & "|"
                End With
                bDailyTransactions = Nothing

                Return True
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GenerateCommemoStockBranchInWardVoucher", gModuleName)
            End Try

        Finally
            ' Clears the reference on both the success path and the error path.
            bDailyTransactions = Nothing
        End Try

    End Function

End Class
