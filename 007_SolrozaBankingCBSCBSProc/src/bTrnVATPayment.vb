' Holds one VAT payment record as properties and moves it between those properties and a DataTable
' returned by dTrnVATPayment, and also posts the ledger entries for paying VAT to the government.
' GetRecord loads the table into rsMain and FillProperties copies its first row into the
' properties, turning database nulls into 0, empty text or DBNull.Value; InsertUpdateRecord does
' the reverse through FillRs and hands rsMain back to the data class. An update therefore needs a
' prior successful GetRecord on the same instance, while an insert builds its own table.
' InsUpdPayToGov first posts through a bDailyTransactions object kept in DailyTrans, then records
' the payment with dTDSMaster, passing DailyAuto, which the posting sets on the BC/PO path. The
' list methods are thin pass-throughs that create a fresh data object per call and rethrow errors
' wrapped by LANVOVEXError.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' gAccountType and gAcCurrency are called through Me below but are not declared in this class, so
''' they come from BusinessCommon.
''' </summary>
Public Class bTrnVatPayment
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError so that wrapped exceptions show where they came
    ''' from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnVatPayment"

    Private mvarBranchCode As Integer
    Private mvarDailyTrnNo As Integer          'local copy
    ''' <summary>
    ''' The date fields are Object so they can hold DBNull.Value as well as a date; FillProperties
    ''' stores DBNull.Value for a null column, and FillRs writes TrnDate and PaymentDate back
    ''' unchanged.
    ''' </summary>
    Private mvarTrnDate As Object          'local copy
    Private mvarFromDate As Object          'local copy
    Private mvarToDate As Object          'local copy
    Private mvarPaymentAmount As Decimal          'local copy
    Private mvarPartyName As String 'local copy
    Private mvarSectionNo As String 'local copy
    Private mvarParticulars As String 'local copy
    Private mvarPaymentDate As Object 'local copy
    Private mvarPaymentBank As String 'local copy
    Private mvarPaymentBranch As String 'local copy
    Private mvarPaymentOpr As Integer 'local copy
    Private mvarPaymentSup As Integer 'local copy
    Private mvarPaymentRemarks As String 'local copy
    Private mvarStatus As Integer 'local copy
    Private mvarVATOnAmount As Decimal 'local copy
    Private mvarVATAmount As Decimal 'local copy

    Private ErrorStr As String
    Private mvarDailyAuto As Integer
    Private mvarGovPayNode As Short
    Private mvarPaymentMode As Short
    Private mvarVATPatternNo As Short
    ''' <summary>
    ''' Replaced by a new instance on each PostAcEntryforVATGovPay call; afterwards it still holds
    ''' the values of the last entry posted, which callers can read since the field is public.
    ''' </summary>
    Public DailyTrans As bDailyTransactions
    ''' <summary>
    ''' Current record table; only row 0 is ever read or written. GetRecord replaces it,
    ''' InsertUpdateRecord may rebuild it, and FillProperties and FillRs throw a wrapped error if it
    ''' is Nothing or has no rows.
    ''' </summary>
    Private rsMain As DataTable

    Public Property VATPatternNo() As Short
        Get
            Return mvarVATPatternNo
        End Get
        Set(ByVal Value As Short)
            mvarVATPatternNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Set from TrnAuto of the debit voucher posted by PostAcEntryforVATGovPay on the BC/PO path;
    ''' InsUpdPayToGov passes it to dTDSMaster.InsUpdForGov.
    ''' </summary>
    Public Property DailyAuto() As Integer
        Get
            Return mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' InsUpdPayToGov treats value 2 as payment by BC/PO, which changes the entries posted; FillRs
    ''' stores 0 as a null column.
    ''' </summary>
    Public Property PaymentMode() As Short
        Get
            Return mvarPaymentMode
        End Get
        Set(ByVal Value As Short)
            mvarPaymentMode = Value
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
    Public Property VATAmount() As Decimal
        Get
            Return mvarVATAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarVATAmount = Value
        End Set
    End Property
    Public Property VATOnAmount() As Decimal
        Get
            Return mvarVATOnAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarVATOnAmount = Value
        End Set
    End Property
    Public Property DailyTrnNo() As Integer
        Get
            DailyTrnNo = mvarDailyTrnNo
        End Get

        Set(ByVal Value As Integer)
            mvarDailyTrnNo = Value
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
    Public Property FromDate() As Object
        Get
            FromDate = mvarFromDate
        End Get
        Set(ByVal Value As Object)
            mvarFromDate = Value
        End Set
    End Property
    Public Property ToDate() As Object
        Get
            ToDate = mvarToDate
        End Get
        Set(ByVal Value As Object)
            mvarToDate = Value
        End Set
    End Property
    Public Property PaymentAmount() As Decimal
        Get
            PaymentAmount = mvarPaymentAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPaymentAmount = Value
        End Set
    End Property
    Public Property PartyName() As String
        Get
            PartyName = Me.mvarPartyName
        End Get
        Set(ByVal Value As String)
            Me.mvarPartyName = Value
        End Set
    End Property
    Public Property SectionNo() As String
        Get
            SectionNo = Me.mvarSectionNo
        End Get
        Set(ByVal Value As String)
            Me.mvarSectionNo = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = Me.mvarParticulars
        End Get
        Set(ByVal Value As String)
            Me.mvarParticulars = Value
        End Set
    End Property

    Public Property PaymentDate() As Object
        Get
            PaymentDate = Me.mvarPaymentDate
        End Get
        Set(ByVal Value As Object)
            Me.mvarPaymentDate = Value
        End Set
    End Property

    Public Property PaymentBank() As String
        Get
            PaymentBank = Me.mvarPaymentBank
        End Get
        Set(ByVal Value As String)
            Me.mvarPaymentBank = Value
        End Set
    End Property

    Public Property PaymentBranch() As String
        Get
            PaymentBranch = Me.mvarPaymentBranch
        End Get
        Set(ByVal Value As String)
            Me.mvarPaymentBranch = Value
        End Set
    End Property

    Public Property PaymentOpr() As Integer
        Get
            PaymentOpr = Me.mvarPaymentOpr
        End Get
        Set(ByVal Value As Integer)
            Me.mvarPaymentOpr = Value
        End Set
    End Property

    Public Property PaymentSup() As Integer
        Get
            PaymentSup = Me.mvarPaymentSup
        End Get
        Set(ByVal Value As Integer)
            Me.mvarPaymentSup = Value
        End Set
    End Property

    Public Property PaymentRemarks() As String
        Get
            PaymentRemarks = Me.mvarPaymentRemarks
        End Get
        Set(ByVal Value As String)
            Me.mvarPaymentRemarks = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = Me.mvarStatus
        End Get
        Set(ByVal Value As Integer)
            Me.mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. IIf evaluates both arms, so each column is read
    ''' even when null; the Object result is then narrowed to the property type, e.g. a null
    ''' VATAmount gives 0D and a null PartyName gives an empty string. DataTable column lookup by
    ''' name ignores case, so "fromdate" and "VATonAmount" match the same columns FillRs writes.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Me.DailyTrnNo = IIf(IsDBNull(.Rows(0)("DailyTrnNo")), 0, .Rows(0)("DailyTrnNo"))
                Me.TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                Me.FromDate = IIf(IsDBNull(.Rows(0)("fromdate")), DBNull.Value, .Rows(0)("fromdate"))
                Me.ToDate = IIf(IsDBNull(.Rows(0)("todate")), DBNull.Value, .Rows(0)("todate"))
                Me.PartyName = IIf(IsDBNull(.Rows(0)("PartyName")), "", .Rows(0)("PartyName"))
                Me.SectionNo = IIf(IsDBNull(.Rows(0)("SectionNo")), "", .Rows(0)("SectionNo"))
                Me.Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                Me.PaymentDate = IIf(IsDBNull(.Rows(0)("PaymentDate")), DBNull.Value, .Rows(0)("PaymentDate"))
                Me.PaymentBank = IIf(IsDBNull(.Rows(0)("PaymentBank")), "", .Rows(0)("PaymentBank"))
                Me.PaymentBranch = IIf(IsDBNull(.Rows(0)("PaymentBranch")), "", .Rows(0)("PaymentBranch"))
                Me.PaymentOpr = IIf(IsDBNull(.Rows(0)("PaymentOpr")), 0, .Rows(0)("PaymentOpr"))
                Me.PaymentSup = IIf(IsDBNull(.Rows(0)("PaymentSup")), 0, .Rows(0)("PaymentSup"))
                Me.PaymentRemarks = IIf(IsDBNull(.Rows(0)("PaymentRemarks")), "", .Rows(0)("PaymentRemarks"))
                Me.VATAmount = IIf(IsDBNull(.Rows(0)("VATAmount")), 0, .Rows(0)("VATAmount"))
                Me.VATOnAmount = IIf(IsDBNull(.Rows(0)("VATonAmount")), 0, .Rows(0)("VATonAmount"))
                Me.PaymentMode = IIf(IsDBNull(.Rows(0)("PaymentMode")), 0, .Rows(0)("PaymentMode"))
                Me.DailyAuto = IIf(IsDBNull(.Rows(0)("DailyAuto")), 0, .Rows(0)("DailyAuto"))
                Me.VATPatternNo = IIf(IsDBNull(.Rows(0)("VATPatternNo")), 0, .Rows(0)("VATPatternNo"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: writes the properties into row 0, storing every 0 number and
    ''' empty string as a null column, so a value of 0 cannot be saved as 0. A null survives a load
    ''' and save: it becomes 0 in FillProperties and 0 becomes null here. A PartyName of Nothing
    ''' compares equal to "" in Visual Basic and is also stored as null.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                .Rows(0)("DailyTrnNo") = IIf(Me.DailyTrnNo = 0, DBNull.Value, Me.DailyTrnNo)
                .Rows(0)("TrnDate") = Me.TrnDate
                ' IsDate screens out DBNull.Value and any non-date text, so only a real date
                ' reaches FromDate and ToDate; TrnDate and PaymentDate get no such check.
                .Rows(0)("FromDate") = IIf(IsDate(Me.FromDate), Me.FromDate, DBNull.Value)
                .Rows(0)("ToDate") = IIf(IsDate(Me.ToDate), Me.ToDate, DBNull.Value)
                .Rows(0)("PartyName") = IIf(Me.PartyName = "", DBNull.Value, Me.PartyName)
                .Rows(0)("SectionNo") = IIf(Me.SectionNo = "", DBNull.Value, Me.SectionNo)
                .Rows(0)("Particulars") = IIf(Me.Particulars = "", DBNull.Value, Me.Particulars)
                .Rows(0)("PaymentDate") = Me.PaymentDate
                .Rows(0)("PaymentBank") = IIf(Me.PaymentBank = "", DBNull.Value, Me.PaymentBank)
                .Rows(0)("PaymentBranch") = IIf(Me.PaymentBranch = "", DBNull.Value, Me.PaymentBranch)
                .Rows(0)("PaymentOpr") = IIf(Me.PaymentOpr = 0, DBNull.Value, Me.PaymentOpr)
                .Rows(0)("PaymentSup") = IIf(Me.PaymentSup = 0, DBNull.Value, Me.PaymentSup)
                .Rows(0)("PaymentRemarks") = IIf(Me.PaymentRemarks = "", DBNull.Value, Me.PaymentRemarks)
                .Rows(0)("VATAmount") = IIf(mvarVATAmount = 0, DBNull.Value, Me.mvarVATAmount)
                .Rows(0)("VATonAmount") = IIf(mvarVATOnAmount = 0, DBNull.Value, Me.mvarVATOnAmount)
                .Rows(0)("PaymentMode") = IIf(Me.PaymentMode = 0, DBNull.Value, Me.PaymentMode)
                .Rows(0)("DailyAuto") = IIf(Me.DailyAuto = 0, DBNull.Value, Me.DailyAuto)
                .Rows(0)("VATPatternNo") = IIf(Me.VATPatternNo = 0, DBNull.Value, Me.VATPatternNo)
                .Rows(0)("Status") = IIf(Me.Status = 0, DBNull.Value, Me.Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Private Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Loads the record for a transaction number, date and branch into rsMain. On a hit the
    ''' properties are overwritten from row 0 and True is returned; with no rows it returns False
    ''' and leaves the properties as they were, but rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pDailyTrnNo As Short, ByVal pDailyTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            rsMain = lgData.GetRecord(pDailyTrnNo, pDailyTrnDate, pBranchCode, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Runs on both return paths and after an exception.
            lgData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Like the other list methods below, creates a new dTrnVATPayment for the call, returns its
    ''' table as is and rethrows any error wrapped with its own method name.
    ''' </summary>
    Public Function GetVATPaymentSummary(ByVal pStDt As Object, ByVal pEndDt As Object) As DataTable
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            Return lgData.GetVATPaymentSummary(pStDt, pEndDt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetVATPaymentSummary", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through dTrnVATPayment and returns its result. For Update,
    ''' rsMain must still hold the row loaded by an earlier GetRecord, since FillRs writes straight
    ''' into row 0. UpdateMode is ByRef but is not changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' A lookup with transaction number 0 supplies a table with the record's columns;
                ' the New DataTable assigned above is replaced by what the data class returns. The
                ' blank row added below becomes row 0, the row FillRs fills, only when this lookup
                ' returns no rows.
                Call GetRecord(0, Me.TrnDate, Me.BranchCode)
                Dim NewRow As DataRow
                NewRow = rsMain.NewRow()
                rsMain.Rows.Add(NewRow)
            End If
            FillRs()
            Return lgData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function
    Public Function GetListForDatenBranch(ByVal PDate As Object, ByVal pBranchCode As Integer) As DataTable
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            Return lgData.GetListForDatenBranch(PDate, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDatenBranch", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            Return lgData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts the ledger entries for a VAT payment to government through DailyTrans and returns
    ''' whether the last insert succeeded. With pIsPayByBCPO True it first inserts a debit voucher,
    ''' keeps its TrnAuto in DailyAuto and reuses its ScrollID, then inserts the credit on the same
    ''' object, so any property of the first entry not reset below carries into the second. With
    ''' False only the credit is inserted, with ScrollID 0, and DailyAuto is left unchanged.
    ''' </summary>
    Private Function PostAcEntryforVATGovPay(ByVal pIsPayByBCPO As Boolean) As Boolean
        Dim lgData As dVATGLPLMaster
        Dim lgDt As DataTable
        Dim lgDailyScrollID As Integer
        Dim lgTrnauto As Integer
        Dim lgAcType As bAccountType

        Try
            lgData = New dVATGLPLMaster
            lgAcType = New bAccountType

            DailyTrans = New bDailyTransactions
            With DailyTrans
                If pIsPayByBCPO = True Then
                    .VoucherTakenFrom = ModuleTypesEnum.TDS
                    .VoucherType = VoucherTypesEnum.VAT
                    .ScrollID = 0
                    If pIsPayByBCPO = True Then
                        .CrDr = TransactionNatureEnum.Debit
                    Else
                        .CrDr = TransactionNatureEnum.Credit
                    End If

                    ' When IsValid fails, nothing is inserted here and the function returns False
                    ' before the account entry.
                    If .IsValid() AndAlso .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                        ' Read only after InsertUpdateRecord returned True; the ScrollID read here
                        ' is reused for the credit entry below.
                        lgTrnauto = .TrnAuto
                        Me.DailyAuto = .TrnAuto
                        lgDailyScrollID = .ScrollID
                    Else
                        Return False
                    End If
                End If
            End With

            ' The credit goes to the account number in the first column of the first row from
            ' dVATGLPLMaster.GetListOfAc; with no rows the method returns False and no credit
            ' entry is posted.
            lgDt = lgData.GetListOfAc()
            If lgDt.Rows.Count = 0 Then
                Return False
            End If

            With DailyTrans
                .AcNo = lgDt.Rows(0)(0)
                ' Account type and currency are both derived from the account number through the
                ' base class, and lgAcType is loaded for that pair.
                .AcType = Me.gAccountType(.AcNo)
                lgAcType.GetRecord(.AcType, Me.gAcCurrency(.AcNo))

                ' The credit uses PaymentAmount, not VATAmount or VATOnAmount.
                .Amount = Me.PaymentAmount
                ' BC/PO credits by TransferCredit with TrnType GovtChallan; any other mode uses
                ' CrByTransfer with TrnType Transfer.
                If pIsPayByBCPO = True Then
                    .CrDr = TransactionNatureEnum.TransferCredit
                Else
                    .CrDr = TransactionNatureEnum.CrByTransfer
                End If
                .ScrollID = lgDailyScrollID
                .VoucherType = VoucherTypesEnum.VAT
                .VoucherTakenFrom = ModuleTypesEnum.TDS
                ' Entry time is the local clock at posting, while both transaction date and value
                ' date below come from PaymentDate.
                .EntryTime = Now
                .OperatorID = Me.PaymentOpr
                .Particulars = "Pay to Gov -  VAT"
                .TrnDate = Me.PaymentDate
                .ValueDate = Me.PaymentDate
                If pIsPayByBCPO = True Then
                    .TrnType = TransactionTypeEnum.GovtChallan
                Else
                    .TrnType = TransactionTypeEnum.Transfer
                End If
                ' The method's result is this credit insert's result.
                Return .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostAcEntryforVATGovPay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Posts the account entries and then records the government payment for the period pStartDate
    ''' to pEndDate. PaymentMode 2 selects the BC/PO posting; any other mode posts only the credit.
    ''' If posting returns False, dTDSMaster is never called and False is returned. The branchCode
    ''' argument, not the BranchCode property, is what reaches InsUpdForGov, together with a literal
    ''' 0.
    ''' </summary>
    Public Function InsUpdPayToGov(ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal branchCode As Integer) As Boolean
        Dim lgData As dTDSMaster
        Try
            lgData = New dTDSMaster

            If Not Me.PostAcEntryforVATGovPay(Me.PaymentMode = 2) Then Return False

            ' This call runs only when PostAcEntryforVATGovPay succeeded.
            Return lgData.InsUpdForGov(pStartDate, pEndDate, Me.PaymentDate, Me.PaymentBank, _
                                       Me.PaymentBranch, Me.PaymentRemarks, _
                                       Me.PaymentOpr, Me.DailyAuto, 0, Me.PaymentMode, branchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsUpdPayToGov", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Arguments reach the data class in the same order: branch first, then start and end date.
    ''' </summary>
    Public Function GetListForPayment(ByVal lgBranchCode As Integer, ByVal pStartDate As Object, ByVal pEndDate As Object) As DataTable
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            Return lgData.GetListForPayment(lgBranchCode, pStartDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayment", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both optional arguments default to 0 and are passed through unchanged.
    ''' </summary>
    Public Function GetListForPayToGovAuto(Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lgData As dTrnVATPayment
        Try
            lgData = New dTrnVATPayment
            Return lgData.GetListForPayToGovAuto(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPayToGovAuto", gModuleName)
        Finally
            lgData = Nothing
        End Try
    End Function

End Class
