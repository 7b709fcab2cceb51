' Tracks branch cheque-book stock as books go to tellers, to customers, back to the branch or
' onward, into lost or loose status, and through maker-checker authorisation. The Get* methods
' load a single stock row into rsMain. FillProperties unpacks it into the properties, and FillRs
' writes it back inside InsertUpdateRecord. The bulk Mark methods instead fetch row sets from
' dChequeBookStockTrnBr, edit them and save them directly. Callers set properties and public
' fields such as lngNoOfBooks and lngUserID, run a validation method that adds pipe-ended text to
' ErrorStr, call the matching Mark method, and later call a PassReject method that posts charge
' vouchers.
Option Strict Off
Option Explicit On

Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bChequeBookStockTrnBr
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name that each Catch block passes to LANVOVEXError, so a wrapped exception records
    ''' the module it came from along with the method name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookStockTrnBr"

    ''' <summary>
    ''' Backing fields mvarAuto through mvarRecAuthorised map one-to-one onto the stock columns of
    ''' the same name. FillProperties fills them from row 0 of rsMain and FillRs copies them back.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarPages As Short 'local copy
    Private mvarSeries As String 'local copy
    Private mvarStartPage As Integer 'local copy
    Private mvarUserId As Integer 'local copy
    Private mvarCustCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    ''' <summary>
    ''' Held as Object so FillProperties can store DBNull.Value for a missing date. FillRs passes
    ''' DBNull through unchanged, so a NULL date survives a load-and-save round trip.
    ''' </summary>
    Private mvarIssueDate As Object 'local copy
    Private mvarIssueBy As Integer 'local copy
    Private mvarIssueAuthorised As Short 'local copy
    Private mvarUserConfirmation As Short 'local copy
    Private mvarUserConfDate As Object 'local copy
    Private mvarReverse As Short 'local copy
    Private mvarReverseAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarDispatchDate As Object 'local copy
    Private mvarDispatchBy As Integer 'local copy
    Private mvarDispatchThru As String 'local copy
    Private mvarDispatchRegNo As String 'local copy
    Private mvarDispatchAuthorised As Short 'local copy
    Private mvarRecDate As Object 'local copy
    Private mvarRecBy As Integer 'local copy
    Private mvarRecAuthorised As Short 'local copy
    ''' <summary>
    ''' FillRs writes this field as it stands, like Status, RecAuthorised and Acknowledged, so a 0
    ''' reaches the database as 0 rather than NULL.
    ''' </summary>
    Private mvarIsLooseCheqBook As Short
    ''' <summary>
    ''' Operator acting on the current request, distinct from the UserId property.
    ''' MarkChequeBookForTeller writes it into each marked row's UserId column. The customer, lost
    ''' and loose flows record it as the dispatching or entering operator.
    ''' </summary>
    Public lngUserID As Integer
    ''' <summary>
    ''' Number of consecutive books to act on, starting at StartPage. The validators require it to
    ''' be non-zero and compare it with the count of stock rows the data layer returns.
    ''' MarkChequeBookForCustomer subtracts it from the summarised stock position.
    ''' </summary>
    Public lngNoOfBooks As Integer
    ''' <summary>
    ''' Holds pipe-terminated messages for the caller. Most checks append to it, but several
    ''' assignments replace it outright, such as the missing UserId check and the liability-base
    ''' account check. Nothing here clears it, so a reused instance carries earlier text forward.
    ''' </summary>
    Public ErrorStr As String  ''Error handling , Chq Bk Issue
    Public TellerIDAlpha As String
    Public TellerIDName As String
    Public TellerCurrency As String
    Public AccountName As String
    ''' <summary>
    ''' Charge amount the caller settles before MarkChequeBookForCustomer, which copies it into the
    ''' inward record's IssueCharges. With BankNatureEnum.Nepal, a positive value also triggers the
    ''' balance check in IsValidIssueToCustomerDtl.
    ''' </summary>
    Public ChequeBookIssueCharges As Decimal
    ''' <summary>
    ''' Copied to the inward record's WaiveCharges. At authorisation, a non-zero stored value
    ''' replaces the issue charge as the amount posted, while the full charge still goes out as the
    ''' actual charge.
    ''' </summary>
    Public CheqBkIssuedWaivedCharges As Decimal
    ''' <summary>
    ''' GenerateChargesVouchers replaces this text when it posts, and GeneratePostageChargesVouchers
    ''' then appends to it. When no issue charge is posted, earlier text stays and postage text is
    ''' added after it.
    ''' </summary>
    Public VoucherGenMsg As String ''For Voucher Generation Message.
    Public RemarksForLost As String ''For CE
    Private mvarAcknowledged As Short
    ''' <summary>
    ''' When True, an unmark in MarkUnMarkChequeBookDelete also detaches the book from its account
    ''' and customer and clears the dispatch details, instead of only resetting Status to 1.
    ''' </summary>
    Public bUnMarkAc_CustNo As Boolean
    'local variable to hold property value
    Private mvarChargesPatternNo As String
    Private mvarChargesSubPatternNo As String
    ''' <summary>
    ''' Pipe-separated list of caret-separated records that ApplyServiceTaxLog reads by position:
    ''' charge type, pattern, tax code, amount, ledger code and charge account at positions 0 to 5.
    ''' A non-empty value is what makes MarkChequeBookForCustomer write the log.
    ''' </summary>
    Public ServiceTaxInfo As String
    Public ServiceTaxVouchInfo As String
    Private mvarCurrencyCode As String
    Private mvarChequeType As Integer
    ''' <summary>
    ''' Copied to the inward record at marking time. Authorisation reads it back from that record,
    ''' not from this field.
    ''' </summary>
    Public ChequeValidity As Integer
    'added to get the A/c type & cirrency of a/c no
    Public AcType As String
    Public AcCurrency As String
    ''' <summary>
    ''' Table whose row 0 backs the properties. GetRecord, GetUniqueRecordByParam,
    ''' GetRecordForTransaction and GetRecordForDeletionMarking each replace it, even with an empty
    ''' result. InsertUpdateRecord in update mode saves whatever row it currently holds, so a load
    ''' must come before an update.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Copied to the inward record's PostageCharges. Authorisation posts that stored amount as both
    ''' the charge and the actual charge.
    ''' </summary>
    Public ChequeBookPostageCharges As Decimal
    Private mvarPostagePatternNo As String
    Private mvarPostageSubPatternNo As String
    ''' <summary>
    ''' Same layout as ServiceTaxVouchInfo; ApplyServiceTaxLogPostage reads it for the postage
    ''' charge.
    ''' </summary>
    Public ServiceTaxInfoPostage As String
    Public ServiceTaxVouchInfoPostage As String
    Private mvarParticulars As String
    ''' <summary>
    ''' Batch number and scroll of the debit voucher posted by GenerateChargesVouchers.
    ''' GeneratePostageChargesVouchers stamps both onto its own vouchers, so postage joins the
    ''' issue-charge batch only when the issue-charge call posts first on the same instance.
    ''' </summary>
    Private mTDBatchNumber As Integer
    Private mScroll As Integer
    ''' <summary>
    ''' Switches the customer flows to a path that bypasses branch stock rows.
    ''' MarkChequeBookForCustomer only writes the inward record, and isCustomerIssuePossible only
    ''' checks for a prior issue. Authorisation inserts the cheque-book record straight from the
    ''' inward row.
    ''' </summary>
    Public IsDirectCustomerDispatch As Boolean
    ''' <summary>
    ''' Plain property wrappers follow. FillProperties loads AutoID, but FillRs never writes it
    ''' back, so the key column is left to the row and the data layer.
    ''' </summary>
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal vData As Integer)
            mvarAuto = vData
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarBranchCode = vData
        End Set
    End Property
    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal vData As Short)
            mvarPages = vData
        End Set
    End Property
    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal vData As String)
            mvarSeries = vData
        End Set
    End Property
    Public Property StartPage() As Integer
        Get
            StartPage = mvarStartPage
        End Get
        Set(ByVal vData As Integer)
            mvarStartPage = vData
        End Set
    End Property
    Public Property UserId() As Integer
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal vData As Integer)
            mvarUserId = vData
        End Set
    End Property
    Public Property CustCode() As Integer
        Get
            CustCode = mvarCustCode
        End Get
        Set(ByVal vData As Integer)
            mvarCustCode = vData
        End Set
    End Property
    ''' <summary>
    ''' Account number kept as Double, where zero means not set: IsValidIssueToCustomerMain rejects
    ''' it and FillRs stores NULL.
    ''' </summary>
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal vData As Double)
            mvarAcno = vData
        End Set
    End Property
    Public Property IssueDate() As Object
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal vData As Object)
            mvarIssueDate = vData
        End Set
    End Property
    Public Property IssueBy() As Integer
        Get
            IssueBy = mvarIssueBy
        End Get
        Set(ByVal vData As Integer)
            mvarIssueBy = vData
        End Set
    End Property
    Public Property IssueAuthorised() As Short
        Get
            IssueAuthorised = mvarIssueAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarIssueAuthorised = vData
        End Set
    End Property
    Public Property UserConfirmation() As Short
        Get
            UserConfirmation = mvarUserConfirmation
        End Get
        Set(ByVal vData As Short)
            mvarUserConfirmation = vData
        End Set
    End Property
    Public Property UserConfDate() As Object
        Get
            UserConfDate = mvarUserConfDate
        End Get
        Set(ByVal vData As Object)
            mvarUserConfDate = vData
        End Set
    End Property
    Public Property Reverse() As Short
        Get
            Reverse = mvarReverse
        End Get
        Set(ByVal vData As Short)
            mvarReverse = vData
        End Set
    End Property
    Public Property ReverseAuthorised() As Short
        Get
            ReverseAuthorised = mvarReverseAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarReverseAuthorised = vData
        End Set
    End Property
    ''' <summary>
    ''' Stock status code; the methods here write the values 0, 1, 9 and 13. FillRs writes it even
    ''' when it is zero.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property
    Public Property DispatchDate() As Object
        Get
            DispatchDate = mvarDispatchDate
        End Get
        Set(ByVal vData As Object)
            mvarDispatchDate = vData
        End Set
    End Property
    Public Property DispatchBy() As Integer
        Get
            DispatchBy = mvarDispatchBy
        End Get
        Set(ByVal vData As Integer)
            mvarDispatchBy = vData
        End Set
    End Property
    Public Property DispatchThru() As String
        Get
            DispatchThru = mvarDispatchThru
        End Get
        Set(ByVal vData As String)
            mvarDispatchThru = vData
        End Set
    End Property
    Public Property DispatchRegNo() As String
        Get
            DispatchRegNo = mvarDispatchRegNo
        End Get
        Set(ByVal vData As String)
            mvarDispatchRegNo = vData
        End Set
    End Property
    Public Property DispatchAuthorised() As Short
        Get
            DispatchAuthorised = mvarDispatchAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarDispatchAuthorised = vData
        End Set
    End Property
    Public Property RecDate() As Object
        Get
            RecDate = mvarRecDate
        End Get
        Set(ByVal vData As Object)
            mvarRecDate = vData
        End Set
    End Property
    Public Property RecBy() As Integer
        Get
            RecBy = mvarRecBy
        End Get
        Set(ByVal vData As Integer)
            mvarRecBy = vData
        End Set
    End Property
    Public Property RecAuthorised() As Short
        Get
            RecAuthorised = mvarRecAuthorised
        End Get
        Set(ByVal vData As Short)
            mvarRecAuthorised = vData
        End Set
    End Property
    Public Property Acknowledged() As Short
        Get
            Acknowledged = mvarAcknowledged
        End Get
        Set(ByVal vData As Short)
            mvarAcknowledged = vData
        End Set
    End Property
    Public Property IsLooseCheqBook() As Short
        Get
            IsLooseCheqBook = mvarIsLooseCheqBook
        End Get
        Set(ByVal vData As Short)
            mvarIsLooseCheqBook = vData
        End Set
    End Property
    Public Property ChargesPatternNo() As String
        Get
            ChargesPatternNo = mvarChargesPatternNo
        End Get
        Set(ByVal vData As String)
            mvarChargesPatternNo = vData
        End Set
    End Property
    Public Property ChargesSubPatternNo() As String
        Get
            ChargesSubPatternNo = mvarChargesSubPatternNo
        End Get
        Set(ByVal vData As String)
            mvarChargesSubPatternNo = vData
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal vData As String)
            mvarCurrencyCode = vData
        End Set
    End Property

    Public Property ChequeType() As Integer
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal vData As Integer)
            mvarChequeType = vData
        End Set
    End Property
    ''' <summary>
    ''' Backs mvarPostagePatternNo; MarkChequeBookForCustomer copies it into the inward record's
    ''' PostagePatternNo.
    ''' </summary>
    Public Property PostaegPatternNo() As String
        Get
            PostaegPatternNo = mvarPostagePatternNo
        End Get
        Set(ByVal value As String)
            mvarPostagePatternNo = value
        End Set
    End Property
    Public Property PostageSubPatternNo() As String
        Get
            PostageSubPatternNo = mvarPostageSubPatternNo
        End Get
        Set(ByVal value As String)
            mvarPostageSubPatternNo = value
        End Set
    End Property
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal vData As String)
            mvarParticulars = vData
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping NULL to 0 for numbers, an empty string
    ''' for text and DBNull.Value for dates. It reads Rows(0) with no count check, so callers test
    ''' Rows.Count first. Each listed column must exist in the table, or the lookup throws and is
    ''' rewrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Pages = IIf(IsDBNull(.Rows(0)("Pages")), 0, .Rows(0)("Pages"))
                Series = IIf(IsDBNull(.Rows(0)("Series")), "", .Rows(0)("Series"))
                StartPage = IIf(IsDBNull(.Rows(0)("StartPage")), 0, .Rows(0)("StartPage"))
                UserId = IIf(IsDBNull(.Rows(0)("UserID")), 0, .Rows(0)("UserID"))
                CustCode = IIf(IsDBNull(.Rows(0)("CustCode")), 0, .Rows(0)("CustCode"))
                Acno = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
                IssueDate = IIf(IsDBNull(.Rows(0)("IssueDate")), DBNull.Value, .Rows(0)("IssueDate"))
                IssueBy = IIf(IsDBNull(.Rows(0)("IssueBy")), 0, .Rows(0)("IssueBy"))
                IssueAuthorised = IIf(IsDBNull(.Rows(0)("IssueAuthorised")), 0, .Rows(0)("IssueAuthorised"))
                UserConfirmation = IIf(IsDBNull(.Rows(0)("UserConfirmation")), 0, .Rows(0)("UserConfirmation"))
                UserConfDate = IIf(IsDBNull(.Rows(0)("UserConfDate")), DBNull.Value, .Rows(0)("UserConfDate"))
                Reverse = IIf(IsDBNull(.Rows(0)("Reverse")), 0, .Rows(0)("Reverse"))
                ReverseAuthorised = IIf(IsDBNull(.Rows(0)("ReverseAuthorised")), 0, .Rows(0)("ReverseAuthorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                DispatchDate = IIf(IsDBNull(.Rows(0)("DispatchDate")), DBNull.Value, .Rows(0)("DispatchDate"))
                DispatchBy = IIf(IsDBNull(.Rows(0)("DispatchBy")), 0, .Rows(0)("DispatchBy"))
                DispatchThru = IIf(IsDBNull(.Rows(0)("DispatchThru")), "", .Rows(0)("DispatchThru"))
                DispatchRegNo = IIf(IsDBNull(.Rows(0)("DispatchRegNo")), "", .Rows(0)("DispatchRegNo"))
                DispatchAuthorised = IIf(IsDBNull(.Rows(0)("DispatchAuthorised")), 0, .Rows(0)("DispatchAuthorised"))
                RecDate = IIf(IsDBNull(.Rows(0)("RecDate")), DBNull.Value, .Rows(0)("RecDate"))
                RecBy = IIf(IsDBNull(.Rows(0)("RecBy")), 0, .Rows(0)("RecBy"))
                RecAuthorised = IIf(IsDBNull(.Rows(0)("RecAuthorised")), 0, .Rows(0)("RecAuthorised"))
                Acknowledged = IIf(IsDBNull(.Rows(0)("Acknowledged")), 0, .Rows(0)("Acknowledged"))
                IsLooseCheqBook = IIf(IsDBNull(.Rows(0)("IsLooseCheqBook")), 0, .Rows(0)("IsLooseCheqBook"))
                ' A NULL currency becomes an empty string here, and FillRs turns an empty string
                ' back into NULL, so the round trip keeps the column NULL.
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                ChequeType = IIf(IsDBNull(.Rows(0)("ChequeType")), 0, .Rows(0)("ChequeType"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 and turns 0 and empty strings
    ''' back into NULL. Dates pass through when they hold DBNull or a value; only Nothing becomes
    ''' NULL. For example, BranchCode 0 is stored as NULL, while Status 0 is stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
                .Rows(0)("Series") = IIf(Series = "", DBNull.Value, Series)
                .Rows(0)("StartPage") = IIf(StartPage = 0, DBNull.Value, StartPage)
                .Rows(0)("UserID") = IIf(UserId = 0, DBNull.Value, UserId)
                .Rows(0)("CustCode") = IIf(CustCode = 0, DBNull.Value, CustCode)
                .Rows(0)("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("IssueDate") = IIf(IsNothing(IssueDate), DBNull.Value, IssueDate)
                .Rows(0)("IssueBy") = IIf(IssueBy = 0, DBNull.Value, IssueBy)
                .Rows(0)("IssueAuthorised") = IIf(IssueAuthorised = 0, DBNull.Value, IssueAuthorised)
                .Rows(0)("UserConfirmation") = IIf(UserConfirmation = 0, DBNull.Value, UserConfirmation)
                .Rows(0)("UserConfDate") = IIf(IsNothing(UserConfDate), DBNull.Value, UserConfDate)
                .Rows(0)("Reverse") = IIf(Reverse = 0, DBNull.Value, Reverse)
                .Rows(0)("ReverseAuthorised") = IIf(ReverseAuthorised = 0, DBNull.Value, ReverseAuthorised)
                ' Status, RecAuthorised, Acknowledged and IsLooseCheqBook skip the zero test, so
                ' these columns keep an explicit 0.
                .Rows(0)("Status") = Status
                .Rows(0)("DispatchDate") = IIf(IsNothing(DispatchDate), DBNull.Value, DispatchDate)
                .Rows(0)("DispatchBy") = IIf(DispatchBy = 0, DBNull.Value, DispatchBy)
                .Rows(0)("DispatchThru") = IIf(DispatchThru = "", DBNull.Value, DispatchThru)
                .Rows(0)("DispatchRegNo") = IIf(DispatchRegNo = "", DBNull.Value, DispatchRegNo)
                .Rows(0)("DispatchAuthorised") = IIf(DispatchAuthorised = 0, DBNull.Value, DispatchAuthorised)
                .Rows(0)("RecDate") = IIf(IsNothing(RecDate), DBNull.Value, RecDate)
                .Rows(0)("RecBy") = IIf(RecBy = 0, DBNull.Value, RecBy)
                .Rows(0)("RecAuthorised") = RecAuthorised
                .Rows(0)("Acknowledged") = Acknowledged
                .Rows(0)("IsLooseCheqBook") = IsLooseCheqBook
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("ChequeType") = IIf(ChequeType = 0, DBNull.Value, ChequeType)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the stock row with key lgAuto into rsMain and fills the properties. When no row
    ''' matches, it returns False and leaves the properties untouched, but rsMain is still replaced
    ''' by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Dim objChqBkD As dChequeBookStockTrnBr
        Try
            objChqBkD = New dChequeBookStockTrnBr
            rsMain = objChqBkD.GetRecord(lgAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties through the data layer. On insert, or when nothing has been loaded yet,
    ''' it builds a fresh row. On update it writes into the row loaded by an earlier Get* call.
    ''' UpdateMode is only read, despite being ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objChqBkD As dChequeBookStockTrnBr
        Dim rsSch As DataRow
        Dim blnRetVal As Boolean
        Try
            objChqBkD = New dChequeBookStockTrnBr
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The data layer's table for key 0 replaces the new empty table and supplies the
                ' column layout that NewRow and FillRs depend on.
                GetRecord(0)
                rsSch = rsMain.NewRow
                rsMain.Rows.Add(rsSch)
            End If
            FillRs()
            ' The result is whatever the data layer reports; exceptions are rewrapped, not
            ' swallowed.
            blnRetVal = objChqBkD.InsertUpdateRecord(rsMain)
            If blnRetVal Then
            End If
            InsertUpdateRecord = blnRetVal
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the data layer listing series available to issue for the branch, page count
    ''' and user. pCurrencyCode is ByRef, so any change the data layer makes reaches the caller.
    ''' </summary>
    Public Function GetAvailableSeriesForIssue(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal lgUserId As Integer, Optional ByRef pCurrencyCode As String = "") As DataTable
        Dim objChqBkD As dChequeBookStockTrnBr
        Try
            objChqBkD = New dChequeBookStockTrnBr
            GetAvailableSeriesForIssue = objChqBkD.GetAvailableSeriesForIssue(lgBranchId, intPages, lgUserId, pCurrencyCode)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableSeriesForIssue", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Allocates lngNoOfBooks books to the teller in lngUserID. It fetches matching branch rows for
    ''' BranchCode, Pages, Series, StartPage and CurrencyCode with a 0 filter argument, sets each
    ''' row's UserId and saves them in one call. It does not check how many rows came back;
    ''' IsValidIssueToTellerDtl does that.
    ''' </summary>
    Public Function MarkChequeBookForTeller() As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Try
            objChqBkStD = New dChequeBookStockTrnBr
            Dim rsIssueToTeller As DataTable
            Dim rsSTock As DataRow
            rsIssueToTeller = objChqBkStD.GetListToMarkForTeller(BranchCode, Pages, Series, 0, StartPage, lngNoOfBooks, CurrencyCode)
            For Each rsSTock In rsIssueToTeller.Rows
                rsSTock("UserId") = lngUserID
            Next
            MarkChequeBookForTeller = objChqBkStD.InsertUpdateRecord(rsIssueToTeller)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkChequeBookForTeller", gModuleName)
        Finally
            objChqBkStD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records a book issue to CustCode and Acno in three stages. First it marks the branch stock
    ''' rows and their dChequeBookStockTrnHO counterparts with Status 1 and dispatch details. Then
    ''' it inserts a bCustomerInwardChqTrn record with the charges for PassRejectForCustomerDespatch
    ''' to authorise, and lowers the summarised stock. Each save overwrites the return value, so the
    ''' result reports the last one.
    ''' </summary>
    Public Function MarkChequeBookForCustomer(ByVal blnByTeller As Boolean) As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim objChqBkStBrD As dChequeBookStockTrnHO
        Dim objChequeBook As bChequeBook
        Dim objCustChq As bCustomerInwardChqTrn
        Dim objChqBkSumm As bChequeBookSummary
        Dim rsCustChqIssue As DataTable
        Try
            objChqBkStD = New dChequeBookStockTrnBr
            objCustChq = New bCustomerInwardChqTrn
            objChequeBook = New bChequeBook
            objChqBkStBrD = New dChequeBookStockTrnHO
            objChqBkSumm = New bChequeBookSummary
            Dim rsCustChqStock As DataTable
            Dim rsSTock As DataRow
            Dim vOpenDate As Object
            Dim objBranch As bBranchMaster
            ' With direct dispatch, stock marking is skipped and control goes straight to the
            ' inward record.
            If IsDirectCustomerDispatch = True Then
                ''No Need for Marking as Already Marked, Only Update The Bor Tables

            Else
                ' A teller may only hand out books already allocated to it, so its user id filters
                ' the rows. A branch issue first runs IsValidIssueToCustomerDtl(True), returns
                ' False if that fails, and then filters with 0.
                If blnByTeller Then
                    rsCustChqIssue = objChqBkStD.GetListToMarkCustomer(BranchCode, Pages, Series, 0, StartPage, lngNoOfBooks, lngUserID, CurrencyCode)
                Else
                    If (IsValidIssueToCustomerDtl(True) = False) Then
                        Exit Function
                    End If
                    rsCustChqIssue = objChqBkStD.GetListToMarkCustomer(BranchCode, Pages, Series, 0, StartPage, lngNoOfBooks, 0, CurrencyCode)
                End If
                ' The branch working date stamps each row's dispatch, and it becomes the inward
                ' record's EntryDate and the service tax reference date.
                vOpenDate = FetchWorkingDate(BranchCode)
                If rsCustChqIssue.Rows.Count > 0 Then
                    For Each rsSTock In rsCustChqIssue.Rows
                        rsSTock("CustCode") = CustCode
                        rsSTock("Acno") = Acno
                        rsSTock("Status") = 1
                        rsSTock("DispatchDate") = vOpenDate
                        rsSTock("DispatchBy") = lngUserID
                        rsSTock("DispatchThru") = DispatchThru
                        rsSTock("DispatchRegNo") = DispatchRegNo
                        ' Each branch row's Pages, Series, StartPage and BranchCode locate its
                        ' dChequeBookStockTrnHO row, which receives the same Status 1 so both
                        ' levels agree.
                        Dim rsHO As DataTable = objChqBkStBrD.GetForMarkStatusAsIssueFromBr_Teller(rsSTock("Pages"), rsSTock("Series"), rsSTock("StartPage"), rsSTock("BranchCode"), CurrencyCode)
                        If rsHO.Rows.Count <> 0 Then
                            rsHO.Rows(0)("Status") = 1
                            MarkChequeBookForCustomer = objChqBkStBrD.InsertUpdateRecord(rsHO)
                        End If
                    Next
                    MarkChequeBookForCustomer = objChqBkStD.InsertUpdateRecord(rsCustChqIssue)
                Else
                    ' When no stock rows match, the inward record, service tax logs and summary
                    ' update are all skipped, and only the branch last-cheque-number step runs.
                    GoTo UpdateBranchLastChqNo
                End If

            End If
            'insert a record in customer inward cheque TABLE
            With objCustChq
                .BranchCode = BranchCode
                .CustNo = CustCode
                .Acno = Acno
                .StartNo = StartPage
                .Pages = Pages
                .Series = Series
                .NoofBooks = lngNoOfBooks
                .OperatorID = lngUserID
                .EntryDate = vOpenDate
                .DispatchThru = DispatchThru
                .DispatchRegNo = DispatchRegNo
                .IssueCharges = ChequeBookIssueCharges
                .WaiveCharges = CheqBkIssuedWaivedCharges
                .PatternNo = ChargesPatternNo
                .SubPatternNo = ChargesSubPatternNo
                .ByTeller = 0
                If blnByTeller Then .ByTeller = 1
                .CurrencyCode = CurrencyCode
                .PostageCharges = ChequeBookPostageCharges
                .PostagePatternNo = PostaegPatternNo
                .PostageSubPatternNo = PostageSubPatternNo
                .Particulars = Particulars
                .ChequeType = ChequeType
                .ChequeValidity = ChequeValidity
                ' The inward record is inserted before the tax logs because its new AutoID becomes
                ' their RefNo. PassRejectForCustomerDespatch later loads this record by that id.
                MarkChequeBookForCustomer = .InsertUpdateRecord(DataUpdateEnum.Insert)
                ' Issue tax logs are written only when the voucher info string is non-empty; an
                ' empty string writes no log.
                If ServiceTaxVouchInfo <> "" Then
                    ApplyServiceTaxLog(DataUpdateEnum.Insert, mvarAcno, mvarBranchCode, vOpenDate, .AutoID, lngUserID, 0)
                End If
                ' Postage tax logs depend only on their own string. After them, the negative book
                ' count lowers the summarised stock, which a rejection in
                ' PassRejectForCustomerDespatch adds back.
                If ServiceTaxVouchInfoPostage <> "" Then
                    ApplyServiceTaxLogPostage(DataUpdateEnum.Insert, mvarAcno, mvarBranchCode, vOpenDate, .AutoID, lngUserID, 0)
                End If
                ''Update the Summarised postion for the books issued.
                objChqBkSumm.UpdateSummarisedPosition(BranchCode, Pages, -lngNoOfBooks)
            End With
UpdateBranchLastChqNo:
            ' When getBankNature returns 9, the branch master's LastChqNo becomes StartNo + Pages
            ' * NoofBooks - 1. For example, start 1001 with two 25-page books gives 1050. This
            ' step also runs after the jump taken when no stock rows match.
            If GetBankNature() = 9 Then
                objBranch = New bBranchMaster
                objBranch.GetRecord(BranchCode)
                objBranch.LastChqNo = objCustChq.StartNo + (objCustChq.Pages * objCustChq.NoofBooks) - 1
                objBranch.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkChequeBookForCustomer", gModuleName)
        Finally
            objChqBkSumm = Nothing
            objChqBkStD = Nothing
            rsCustChqIssue = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists inward cheque-book records awaiting authorisation through the data layer's
    ''' teller-oriented query; pSpr is passed through.
    ''' </summary>
    Public Function GetListForCustomerDespatchAutho(ByVal lgBranchId As Integer, ByVal lgUserId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objCustChq As dCustomerInwardChqTrn
        Try
            objCustChq = New dCustomerInwardChqTrn
            GetListForCustomerDespatchAutho = objCustChq.GetListForCustomerDespatchAuthoForBr_Teller(lgBranchId, lgUserId, pSpr)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerDespatchAutho", gModuleName)
        Finally
            objCustChq = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same listing as GetListForCustomerDespatchAutho, but through the data layer's branch-issue
    ''' query.
    ''' </summary>
    Public Function GetListForCustomerDespatchAuthoIssue(ByVal lgBranchId As Integer, ByVal lgUserId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objCustChq As dCustomerInwardChqTrn
        Try
            objCustChq = New dCustomerInwardChqTrn
            GetListForCustomerDespatchAuthoIssue = objCustChq.GetListForCustomerDespatchAuthoForBrIssue(lgBranchId, lgUserId, pSpr)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerDespatchAutho", gModuleName)
        Finally
            objCustChq = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises or rejects an inward record created by MarkChequeBookForCustomer. Both outcomes
    ''' stamp Authorised, Supervisor and AuthoDate and save the record last. A pass issues
    ''' cheque-book records, posts charges, may update the minimum balance, and raises an indent and
    ''' an alert. A reject sets Status 9, returns books to the summary and unmarks the stock rows.
    ''' An early stop returns False with the reason in ErrorStr.
    ''' </summary>
    Public Function PassRejectForCustomerDespatch(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal blnByTeller As Boolean, ByVal intPassReject As TransactionPassRejectEnum, Optional ByRef vrTerminalNo As Object = Nothing) As Boolean
        Dim objCustChq As dCustomerInwardChqTrn
        Dim rsCustChq As DataTable
        Dim rsCustChqhist As DataTable
        Dim rsCustChqIssue As DataTable
        Dim rsBrIssue As DataTable
        Dim rsHOIssue As DataTable
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim objChqBkStBrD As dChequeBookStockTrnHO
        Dim objChequeBook As bChequeBook
        Dim objBankParameters As bBankParameters
        Dim runTimeInformation As String = String.Empty
        Dim objChqBkSumm As bChequeBookSummary
        Dim strCurrencyCode As String
        Dim datIssueDate As Object
        Dim shtNature As Short
        Dim strChqAlpha As String
        Dim lngAcNo As Double
        Dim lngBranchId As Integer
        Dim shtPages As Short
        Dim lngChqStartNo As Integer
        Dim lngNoBooks As Integer
        Dim lngChqOperator As Integer
        Dim rsIssue As DataRow
        Dim chqBkTrfToBrDt As Object
        Dim decChargeAmt As Decimal
        Dim waivedAmount As Decimal
        Dim decPostageCharges As Decimal
        Dim rstSTax As DataTable
        PassRejectForCustomerDespatch = False
        Dim strParticulars As String
        Try
            Dim blnRetVal As Boolean

            Dim vTerminalNo As Integer
            ' A missing terminal number defaults to 0. It is later used as entry and authorisation
            ' node on the vouchers and in the alert.
            If IsNothing(vrTerminalNo) = True Then
                vTerminalNo = 0
            Else
                vTerminalNo = vrTerminalNo
            End If
            objCustChq = New dCustomerInwardChqTrn
            objChequeBook = New bChequeBook
            objChqBkStD = New dChequeBookStockTrnBr
            objChqBkSumm = New bChequeBookSummary
            rsCustChq = objCustChq.GetRecord(lgAuto)
            ' The working date of branch 0 serves as issue and authorisation date here, whereas
            ' the voucher methods look up the record's own branch date.
            datIssueDate = FetchWorkingDate(0)
            If rsCustChq.Rows.Count = 0 Then
                PassRejectForCustomerDespatch = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0243") ''Record Not Found.
                Exit Function
            End If
            ' Maker-checker rule: a supervisor may not pass a record they entered. Rejections skip
            ' this check.
            If intPassReject = TransactionPassRejectEnum.Pass Then
                If Not IsDBNull(rsCustChq.Rows(0)("Operator")) Then
                    If rsCustChq.Rows(0)("Operator") = iSpr Then
                        PassRejectForCustomerDespatch = False
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0244") & "|"
                        Exit Function
                    End If
                End If
            End If
            With rsCustChq
                strCurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                lngAcNo = .Rows(0)("Acno")
                lngBranchId = .Rows(0)("BranchCode")
                shtPages = .Rows(0)("Pages")
                strChqAlpha = .Rows(0)("Series")
                lngChqStartNo = .Rows(0)("StartNo")
                lngNoBooks = .Rows(0)("NoofBooks")
                ' These values drive the rest of the method. lngChqStartNo starts at the record's
                ' StartNo and advances as cheque-book records are inserted.
                lngChqOperator = .Rows(0)("Operator")
                ' These authorisation columns are set for pass and reject alike, and reach the
                ' database only through the final save.
                .Rows(0)("Authorised") = 1
                .Rows(0)("Supervisor") = iSpr
                .Rows(0)("AuthoDate") = datIssueDate
                chqBkTrfToBrDt = rsCustChq.Rows(0)("EntryDate")
                decChargeAmt = IIf(IsDBNull(.Rows(0)("IssueCharges")), 0, .Rows(0)("IssueCharges"))
                waivedAmount = IIf(IsDBNull(.Rows(0)("WaiveCharges")), 0, .Rows(0)("WaiveCharges"))
                decPostageCharges = IIf(IsDBNull(.Rows(0)("PostageCharges")), 0, .Rows(0)("PostageCharges"))
                strParticulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                If intPassReject = TransactionPassRejectEnum.Reject Then
                    ' Rejection adds NoofBooks back to the summarised position, reversing the
                    ' subtraction made at marking time.
                    .Rows(0)("Status") = 9
                    objChqBkSumm.UpdateSummarisedPosition(lngBranchId, shtPages, lngNoBooks)
                End If
            End With
            ' For the two bank natures tested below, a pass with a positive charge stops with the
            ' shortage text in ErrorStr when the account cannot cover it. Nothing has been saved
            ' on the pass path at that point.
            shtNature = getBankNature
            ''Check the balance to provision for the charges.
            If intPassReject = TransactionPassRejectEnum.Pass _
                AndAlso decChargeAmt > 0 _
                AndAlso (shtNature = BankNatureEnum.enICICI Or shtNature = BankNatureEnum.Nepal) Then
                If IsBalanceShort(lngAcNo, runTimeInformation, decChargeAmt) Then
                    ErrorStr = runTimeInformation
                    Exit Function
                End If
            End If
            ' Direct dispatch inserts one cheque-book record from the inward row's own data,
            ' starting at StartNo, without consulting branch stock.
            If IsDirectCustomerDispatch = True Then
                With objChequeBook
                    .BranchCode = lngBranchId
                    .Acno = lngAcNo
                    .ChequeAlpha = strChqAlpha
                    .Pages = shtPages
                    .ChequeType = IIf(IsDBNull(rsCustChq.Rows(0)("ChequeType")), 0, rsCustChq.Rows(0)("ChequeType"))
                    .ChequeValidity = IIf(IsDBNull(rsCustChq.Rows(0)("ChequeValidity")), 0, rsCustChq.Rows(0)("ChequeValidity"))
                    .ChequeNumber = lngChqStartNo
                    .IssuedOperator = lngChqOperator
                    .IssuedDate = datIssueDate
                    .IssuedSupervisor = iSpr
                    .Authorised = 1
                    .Particulars = strParticulars
                    blnRetVal = .InsertUpdateRecord(DataUpdateEnum.Insert)

                    If blnRetVal = False Then
                        ErrorStr += "Error Issuing Cheque Book|objBChqBk.ErrorStr"
                    End If
                    lngChqStartNo += shtPages
                End With
            Else
                ' Rows are fetched with filter argument 1, where marking used 0. A teller issue is
                ' also restricted to the record's operator.
                If blnByTeller Then
                    rsBrIssue = objChqBkStD.GetListToMarkCustomer(lngBranchId, shtPages, strChqAlpha, 1, lngChqStartNo, lngNoBooks, lngChqOperator, strCurrencyCode)
                Else
                    rsBrIssue = objChqBkStD.GetListToMarkCustomer(lngBranchId, shtPages, strChqAlpha, 1, lngChqStartNo, lngNoBooks, 0, strCurrencyCode)
                End If
                ' With no stock rows there is nothing to authorise. The method returns False with
                ' a branch-specific message, and the inward record is not saved.
                If rsBrIssue.Rows.Count = 0 Then
                    If blnByTeller Then
                        PassRejectForCustomerDespatch = False
                        ErrorStr = "Stock Not Found At Branch|"
                        Exit Function
                    Else
                        PassRejectForCustomerDespatch = False
                        ErrorStr = "Stock Not Found At Branch Level For Issue Marking|"
                        Exit Function
                    End If
                End If
                objChqBkStBrD = New dChequeBookStockTrnHO
                ' On pass, each row gets dispatch and issue authorisation, and its
                ' dChequeBookStockTrnHO row gets the account and customer. A cheque-book record is
                ' inserted at the running start, which then advances by the row's Pages. With
                ' start 1001 and 25-page books, the records begin at 1001, 1026, and so on.
                For Each rsIssue In rsBrIssue.Rows
                    If intPassReject = TransactionPassRejectEnum.Pass Then
                        rsIssue("DispatchAuthorised") = 1
                        rsIssue("IssueDate") = chqBkTrfToBrDt
                        rsIssue("IssueBy") = lngChqOperator
                        rsIssue("IssueAuthorised") = 1
                        ' The lookup uses the running start, so each book finds its own
                        ' dChequeBookStockTrnHO row.
                        rsHOIssue = objChqBkStBrD.GetForMarkStatusAsIssueFromBr_Teller(shtPages, strChqAlpha, lngChqStartNo, lngBranchId, strCurrencyCode)
                        If rsHOIssue.Rows.Count <> 0 Then
                            rsHOIssue.Rows(0)("Acno") = rsIssue("Acno")
                            rsHOIssue.Rows(0)("CustNo") = rsIssue("CustCode")
                            blnRetVal = objChqBkStBrD.InsertUpdateRecord(rsHOIssue)
                        End If
                        ''Assign The Chq amd Related Field Data to the 
                        ''Chequebook Table
                        With objChequeBook
                            .BranchCode = rsIssue("BranchCode")
                            .Acno = rsIssue("Acno")
                            .ChequeAlpha = rsIssue("Series")
                            .Pages = rsIssue("Pages")
                            .ChequeNumber = lngChqStartNo
                            .IssuedOperator = lngChqOperator
                            .IssuedDate = datIssueDate
                            .IssuedSupervisor = iSpr
                            .Authorised = 1
                            .Particulars = strParticulars
                            .ChequeType = IIf(IsDBNull(rsIssue("ChequeType")), 0, rsIssue("ChequeType"))
                            .ChequeValidity = IIf(IsDBNull(rsCustChq.Rows(0)("ChequeValidity")), 0, rsCustChq.Rows(0)("ChequeValidity"))
                            blnRetVal = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' A failed insert only appends to ErrorStr. The loop continues, and
                            ' the overall result still comes from the final save.
                            If blnRetVal = False Then
                                ErrorStr += "Error Issuing Cheque Book|objBChqBk.ErrorStr"
                            End If
                            lngChqStartNo += rsIssue("Pages")
                        End With
                    Else
                        ' On reject, the stock row loses its dispatch details, customer and
                        ' account and gets Status 0; its dChequeBookStockTrnHO row is also set to
                        ' 0.
                        rsIssue("DispatchBy") = DBNull.Value
                        rsIssue("DispatchRegNo") = DBNull.Value
                        rsIssue("DispatchDate") = DBNull.Value
                        rsIssue("DispatchThru") = DBNull.Value
                        rsIssue("Status") = 0
                        rsIssue("CustCode") = DBNull.Value
                        rsIssue("Acno") = DBNull.Value
                        rsHOIssue = objChqBkStBrD.GetForMarkStatusAsIssueFromBr_Teller(shtPages, strChqAlpha, lngChqStartNo, lngBranchId, strCurrencyCode)
                        If rsHOIssue.Rows.Count <> 0 Then
                            rsHOIssue.Rows(0)("Status") = 0
                            blnRetVal = objChqBkStBrD.InsertUpdateRecord(rsHOIssue)
                        End If
                    End If
                Next
                blnRetVal = objChqBkStD.InsertUpdateRecord(rsBrIssue)
            End If
            ' Pass-only follow-up. The minimum balance is updated unless the bank parameters load
            ' and NotUpdMinBalOnChqIss is 1; if they cannot be loaded, the update still happens.
            If intPassReject = TransactionPassRejectEnum.Pass Then
                objBankParameters = New bBankParameters
                If Not objBankParameters.GetRecord OrElse objBankParameters.NotUpdMinBalOnChqIss <> 1 Then
                    objBankParameters = Nothing
                    If objChequeBook Is Nothing Then objChequeBook = New bChequeBook
                    objChequeBook.UpdateMinBalanceInAcMst(lngAcNo, objChequeBook.ChequeType)
                End If
                ''Generate the Charges Voucher.
                GenerateChargesVouchers(lngBranchId, lngAcNo, lngNoBooks * shtPages, iSpr, vTerminalNo, IIf(waivedAmount = 0, decChargeAmt, waivedAmount), decChargeAmt, rsCustChq.Rows(0)("Operator"), lgAuto)
                ' Postage vouchers follow the issue-charge vouchers so they can reuse the batch
                ' and scroll that call recorded. Both get total leaves; for example, 2 books of 25
                ' pages gives 50. The issue amount posted is WaiveCharges when non-zero, otherwise
                ' the full charge, which also goes out as the actual charge.
                GeneratePostageChargesVouchers(lngBranchId, lngAcNo, lngNoBooks * shtPages, iSpr, vTerminalNo, decPostageCharges, decPostageCharges, rsCustChq.Rows(0)("Operator"), lgAuto)
                ''Check and create stock indent
                Dim objChqBkIndentTrn As New bChequeBookIndentTrn
                ' A stock indent is requested for the branch and page size after every pass,
                ' referenced by the inward record id. ChequeType comes from this object's
                ' property, not from the record.
                objChqBkIndentTrn.CreateNewStockIndent(lngBranchId, shtPages, ChequeType, datIssueDate, enChqStationaryType.Cheque, "", "", 0, iSpr, "CustomerInwardChqTrn:" & lgAuto)
                objChqBkIndentTrn = Nothing
                ''raise the alert regarding the cheque book issue 
                Dim objCustomerAlerts As New dCustomerAlerts
                ' The customer alert receives the account, book count, page size, terminal and
                ' supervisor.
                objCustomerAlerts.GenerateNewChequeBookAllotedAlerts(lngAcNo, lngNoBooks, shtPages, vTerminalNo, iSpr)
                objCustomerAlerts = Nothing
            End If
            ' The inward record is saved last for both outcomes, and its save result is the
            ' method's return value.
            blnRetVal = objCustChq.InsertUpdateRecord(rsCustChq)
            PassRejectForCustomerDespatch = blnRetVal
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForCustomerDespatch", gModuleName)
        Finally
            rsBrIssue = Nothing
            rsCustChq = Nothing
            rsHOIssue = Nothing
            objChqBkStBrD = Nothing
            objCustChq = Nothing
            objChequeBook = Nothing
            objChqBkStD = Nothing
            objChqBkSumm = Nothing
            objBankParameters = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through listing series that the given teller holds and could return to the branch.
    ''' pCurrencyCode is ByRef.
    ''' </summary>
    Public Function GetSeriesListToMarkReturnByTellerToBr(ByVal lgBranchId As Integer, ByVal lgUserId As Integer, ByVal intPages As Short, Optional ByRef pCurrencyCode As String = "") As DataTable
        Dim objChqBkD As dChequeBookStockTrnBr
        Try
            objChqBkD = New dChequeBookStockTrnBr
            GetSeriesListToMarkReturnByTellerToBr = objChqBkD.GetSeriesListToMarkReturnByTellerToBr(lgBranchId, lgUserId, intPages, pCurrencyCode)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSeriesListToMarkReturnByTellerToBr", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns books held by teller lngUserID to the branch pool by clearing UserId on matching
    ''' rows. A row is cleared only when the first row's CurrencyCode is not NULL and the row's
    ''' currency equals CurrencyCode; other rows are saved unchanged. Returns False when no rows
    ''' match.
    ''' </summary>
    Public Function MarkReturnChqBookFromTeller() As Boolean
        Dim objChqBkD As dChequeBookStockTrnBr
        Try
            Dim rsIssueToBr As DataTable
            Dim rsBrIssue As DataRow
            objChqBkD = New dChequeBookStockTrnBr
            rsIssueToBr = objChqBkD.GetListToMarkReturnToBr(lngUserID, BranchCode, Pages, StartPage, lngNoOfBooks, Series)
            If rsIssueToBr.Rows.Count > 0 Then
                For Each rsBrIssue In rsIssueToBr.Rows
                    If Not IsDBNull(rsIssueToBr.Rows(0)("CurrencyCode")) Then
                        If rsBrIssue("CurrencyCode") = CurrencyCode Then
                            rsBrIssue("UserId") = DBNull.Value ''updated so that the cheque book can be dispatched .
                        End If
                    End If
                Next
                MarkReturnChqBookFromTeller = objChqBkD.InsertUpdateRecord(rsIssueToBr)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkReturnChqBookFromTeller", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets Status 13 on the branch rows being sent back, then inserts a bReturnInwardChqTrn record
    ''' with Despatch 1 describing the range. The result is that of the last insert, and an empty
    ''' list returns False with nothing written. Series is neither part of the lookup nor of the
    ''' return record.
    ''' </summary>
    Public Function MarkReturnToHO() As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim rsChqBkStock As DataTable
        Dim rsStock As DataRow
        Dim objInwardChqBk As bReturnInwardChqTrn
        Try
            objInwardChqBk = New bReturnInwardChqTrn
            objChqBkStD = New dChequeBookStockTrnBr
            rsChqBkStock = objChqBkStD.GetListToMarkReturnToHO(BranchCode, Pages, StartPage, lngNoOfBooks, False)
            If rsChqBkStock.Rows.Count > 0 Then
                For Each rsStock In rsChqBkStock.Rows
                    rsStock("Status") = 13
                Next
                MarkReturnToHO = objChqBkStD.InsertUpdateRecord(rsChqBkStock)
                With objInwardChqBk
                    .BranchCode = BranchCode
                    .Pages = Pages
                    .StartNo = StartPage
                    .NoofBooks = lngNoOfBooks
                    .Despatch = 1
                    MarkReturnToHO = .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkReturnToHO", gModuleName)
        Finally
            objInwardChqBk = Nothing
            objChqBkStD = Nothing
        End Try
    End Function

    ''' <summary>
    ''' First-stage teller check: UserId must be set, then isValidTellerID confirms the user. A
    ''' missing UserId replaces ErrorStr; later failures append.
    ''' </summary>
    Public Function isValidIssueToTellerMain() As Boolean
        Dim blnRetVal As Boolean = True
        Try
            If (UserId = 0) Then
                blnRetVal = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0245") & "|"
                Return blnRetVal
            Else
                If (isValidTellerID = False) Then
                    blnRetVal = False
                End If
            End If
            Return blnRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidIssueToTellerMain", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the user in UserId and copies its alpha code and name, taking TellerCurrency from this
    ''' object's currency. A user from another branch fails at once, before the authorised check. An
    ''' unauthorised or unknown user also fails, each appending its own message.
    ''' </summary>
    Private Function isValidTellerID() As Boolean
        Dim objUsers As bUsers
        Try
            isValidTellerID = True
            objUsers = New bUsers
            If objUsers.GetRecord((UserId)) Then
                TellerIDAlpha = objUsers.AlphaCode
                TellerIDName = objUsers.Name
                TellerCurrency = mvarCurrencyCode
                If BranchCode <> objUsers.BranchCode Then
                    isValidTellerID = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0246") & "|"
                    Exit Function
                End If
                If objUsers.Authorised = 0 Then
                    isValidTellerID = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0247") & "|"
                End If
            Else
                isValidTellerID = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0248") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidTellerID", gModuleName)
        Finally
            objUsers = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Second-stage teller check. All three field tests run, so every missing value is reported
    ''' together. The stock queries in isTellerIssuePossible run only when all three pass.
    ''' </summary>
    Public Function IsValidIssueToTellerDtl() As Boolean
        Dim blnRetVal As Boolean = True
        Try
            If Series = "" Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
            End If
            If StartPage = 0 Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0250") & "|"
            End If
            If lngNoOfBooks = 0 Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0251") & "|"
            End If
            If (blnRetVal) Then
                blnRetVal = isTellerIssuePossible()
                If (blnRetVal = False) Then
                    Return blnRetVal
                End If
            End If
            Return blnRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidIssueToTellerDtl", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Detail check before a customer issue. Under BankNatureEnum.Nepal with a positive issue
    ''' charge, a balance shortfall ends the check at once, with ErrorStr replaced by the shortage
    ''' text. Otherwise the field tests accumulate, and the start number is checked only when
    ''' non-zero. The stock checks run only if everything passed, and blnByBranch goes through
    ''' unchanged.
    ''' </summary>
    Public Function IsValidIssueToCustomerDtl(ByVal blnByBranch As Boolean) As Boolean
        Dim blnRetVal As Boolean
        Dim sOutAcMsg As String = ""
        Dim strTempChqAlpha As String = ""
        Dim strTempCustomerName As String = ""
        Dim vWorkingDate As Object
        Dim strAcCurrency As String = ""
        Dim shtNature As Short
        Dim runTimeInformation As String = String.Empty
        blnRetVal = True
        Try
            shtNature = getBankNature
            'call identifies that chq book is being issue to customer account
            'this will consider cheque book issue charges if any balance is available
            If ChequeBookIssueCharges > 0 AndAlso shtNature = BankNatureEnum.Nepal Then 'NEPAL = 12
                If IsBalanceShort(Acno, runTimeInformation, ChequeBookIssueCharges) Then
                    ErrorStr = runTimeInformation
                    blnRetVal = False
                    Return blnRetVal
                End If
            End If
            vWorkingDate = FetchWorkingDate(BranchCode)
            If Series = "" Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
            End If
            If StartPage = 0 Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0250") & "|"
            ElseIf Not ValidStartNo(StartPage, Pages) Then
                blnRetVal = False
            End If
            If lngNoOfBooks = 0 Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0251") & "|"
            End If
            If (blnRetVal) Then
                blnRetVal = isCustomerIssuePossible(blnByBranch)
                If (blnRetVal = False) Then
                    Return blnRetVal
                End If
            End If
            Return blnRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidIssueToCustomerDtl", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Two queries decide. Any row from IsValidForIssueToTeller marks a conflict but does not stop
    ''' the method, so both messages can appear. The stock query must then return at least
    ''' lngNoOfBooks rows: 3 books against 2 rows fails with the shortage message, and zero rows
    ''' fails with its own message and exits.
    ''' </summary>
    Private Function isTellerIssuePossible() As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim rsChqStock As DataTable
        Try
            objChqBkStD = New dChequeBookStockTrnBr
            isTellerIssuePossible = True
            rsChqStock = objChqBkStD.IsValidForIssueToTeller(BranchCode, Pages, Series, StartPage, lngNoOfBooks, CurrencyCode)
            If rsChqStock.Rows.Count <> 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0252") & "|"
                isTellerIssuePossible = False
            End If
            rsChqStock = objChqBkStD.IsStockAvailableForIssueToTeller(BranchCode, Pages, Series, StartPage, lngNoOfBooks, "")
            If rsChqStock.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0253") & "|"
                isTellerIssuePossible = False
                Exit Function
            End If
            If rsChqStock.Rows.Count < lngNoOfBooks Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0254") & "|"
                isTellerIssuePossible = False
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isTellerIssuePossible", gModuleName)
        Finally
            rsChqStock = Nothing
            objChqBkStD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' First-stage customer check: Acno must be non-zero, then IsValidAccount loads the account.
    ''' Run it before MarkChequeBookForCustomer, because IsValidAccount sets CustCode, which marking
    ''' writes onto the stock rows.
    ''' </summary>
    Public Function IsValidIssueToCustomerMain(ByVal blnByBranch As Boolean) As Boolean
        Dim blnRetVal As Boolean = True
        Dim sOutAcMsg As String = ""
        Dim strTempChqAlpha As String = ""
        Dim strTempCustomerName As String = ""
        Dim vWorkingDate As Object
        Dim strAcCurrency As String = ""
        Try
            If (Acno = 0) Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0255") & "|"
                Return blnRetVal
            Else
                blnRetVal = IsValidAccount()
                If (blnRetVal = False) Then
                    Return blnRetVal
                End If
            End If
            Return blnRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidIssueToCustomerMain", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Loads Acno and copies its customer number, name, type code and currency into this object,
    ''' even when later checks fail. Base types Assets and enuLiabilityBase are rejected, and that
    ''' message replaces ErrorStr; other base types defer to the account's own IsValidAccount.
    ''' Separately, a type without cheque-book facility fails unless its base type is
    ''' InvestmentAccounts or Term_Deposits.
    ''' </summary>
    Private Function IsValidAccount() As Boolean
        Dim objAccount As bAccounts
        Try
            objAccount = New bAccounts
            IsValidAccount = True
            If objAccount.GetRecord(Acno) Then
                CustCode = objAccount.CustomerNumber
                AccountName = objAccount.Name
                AcType = objAccount.AccountType.AlphaCode
                AcCurrency = objAccount.CurrencyCode
                If objAccount.BaseType <> BaseTypeEnum.Assets And objAccount.BaseType <> BaseTypeEnum.enuLiabilityBase Then
                    If Not objAccount.IsValidAccount Then
                        IsValidAccount = False
                        ErrorStr = ErrorStr & objAccount.ErrorStr & "|"
                    End If
                Else
                    IsValidAccount = False
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0256") & "|"  ''Cheque Book Is Meant For Liability Based Accounts Only.
                End If
                If objAccount.AccountType.CheqBkFacilityApplicable = False AndAlso objAccount.BaseType <> BaseTypeEnum.InvestmentAccounts AndAlso objAccount.BaseType <> BaseTypeEnum.Term_Deposits Then
                    IsValidAccount = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1434") & "|"
                    Exit Function
                End If
            Else
                IsValidAccount = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0171") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
        Finally
            objAccount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Defers to the bank parameters on whether StartNumber fits the Pages layout, appending their
    ''' message on failure. The Pages parameter shadows the property inside this method. On an
    ''' exception, the message is appended before the rethrow.
    ''' </summary>
    Private Function ValidStartNo(ByVal StartNumber As Integer, ByVal Pages As Short) As Boolean
        Dim intNoOfPages As Integer
        Dim strChqBookMsg As String = ""
        Dim objBankParam As bBankParameters
        Try
            ValidStartNo = False
            objBankParam = New bBankParameters
            If Not objBankParam.ValidStartCheqBookNo(StartNumber, Pages, strChqBookMsg) Then
                ValidStartNo = False
                ErrorStr = ErrorStr & strChqBookMsg
                Exit Function
            Else
                ValidStartNo = True
                Exit Function
            End If
        Catch ex As Exception
            ErrorStr = ErrorStr & ex.Message
            ValidStartNo = False
            Throw LANVOVEXError(ex, "ValidStartNo", gModuleName)
        Finally
            objBankParam = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Stock check for a customer issue. Direct dispatch only asks whether StartPage and Series
    ''' were already issued. Otherwise a conflict query and a stock query run with UserId and
    ''' blnByBranch. Zero stock rows are split into already-issued and not-available cases through
    ''' dChequeBook, and fewer rows than lngNoOfBooks fails with the shortage message.
    ''' </summary>
    Private Function isCustomerIssuePossible(ByVal blnByBranch As Boolean) As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim rsChqStock As DataTable
        Dim objChq As dChequeBook
        Try
            objChqBkStD = New dChequeBookStockTrnBr
            isCustomerIssuePossible = True
            If IsDirectCustomerDispatch = True Then
                objChq = New dChequeBook
                If (objChq.CheckAlreadyCheqBkIssuedForNewIssue(StartPage, Series) = True) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0258") & "|"  '"Chq Bk Already Reissued[Branch Issued]"
                    isCustomerIssuePossible = False
                End If
                Exit Function
            Else
                'default value passed True for Branch level i.e called from cheque book issue to customer
                'blnByBranch passed False from teller and does not validate StartNo

                rsChqStock = objChqBkStD.IsValidForIssueToCustomer(BranchCode, Pages, Series, StartPage, lngNoOfBooks, UserId, blnByBranch)

                If rsChqStock.Rows.Count <> 0 Then
                    isCustomerIssuePossible = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0257") & "|"
                End If
                rsChqStock = objChqBkStD.IsStockAvailableForIssueToCustomer(BranchCode, Pages, Series, StartPage, lngNoOfBooks, UserId, blnByBranch)
                ''Check for the Available Stock/(StartNo)
                If rsChqStock.Rows.Count = 0 Then
                    objChq = New dChequeBook
                    If objChq.CheckAlreadyCheqBkIssuedForNewIssue(StartPage, Series) = True Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0258") & "|"  '"Chq Bk Already Reissued[Branch Issued]"
                        isCustomerIssuePossible = False
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0259") & "|" '"Stock Not Available For Issue|"
                        isCustomerIssuePossible = False
                    End If
                    Exit Function
                End If
                If rsChqStock.Rows.Count < lngNoOfBooks Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0260") & "|"
                    isCustomerIssuePossible = False
                End If
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isCustomerIssuePossible", gModuleName)
        Finally
            objChq = Nothing
            objChqBkStD = Nothing
            rsChqStock = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Computes the run-time issue charge through bChargeCalc for the given pattern and
    ''' sub-pattern, passing total leaves, pages and book count. The service tax amount and info
    ''' strings come back through the ByRef arguments, and errorMsg receives the calculator's
    ''' ErrorStr.
    ''' </summary>
    Public Function getChequeBookIssueChgs(ByVal dblAcNo As Double, ByVal lgTotalLeafs As Integer, ByVal dblReturnPLAc As Double,
                                           ByVal strPatNo As String, ByVal strSubPatNo As String, ByRef pOutServiceTax As Decimal,
                                           ByRef pOutServTaxInfo As String, ByRef pOutServiceTaxVouchInfo As String, Optional ByVal pNoofBook As Integer = 0,
                                           Optional ByVal pPages As Integer = 0, Optional ByRef errorMsg As String = "") As Decimal
        Dim dblLPLAc As Double
        Dim lngVType As Integer
        Dim vWorkingDate As Object
        Dim objChgCalc As bChargeCalc
        Dim vAbChgAcNo As Double
        Try
            objChgCalc = New bChargeCalc
            lngVType = Val(Strings.Mid(dblAcNo, 1, 4))
            vWorkingDate = FetchWorkingDate(0)
            getChequeBookIssueChgs = objChgCalc.GetRunTimeChgForPatternSubPattern((dblAcNo), EnumCharges.ChargesEnum.chgChequebookIssueCharges, strPatNo, strSubPatNo, dblLPLAc, lgTotalLeafs, pPages, 0, False, False, 0, pOutServiceTax, pOutServTaxInfo, pOutServiceTaxVouchInfo, 0, False, pNoofBook, 0)
            errorMsg = objChgCalc.ErrorStr
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChequeBookIssueChgs", gModuleName)
        Finally
            objChgCalc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same calculation as getChequeBookIssueChgs, but for the postage charge and without returning
    ''' the calculator's error text.
    ''' </summary>
    Public Function getChequeBookPostageChgs(ByVal dblAcNo As Double, ByVal lgTotalLeafs As Integer, ByVal dblReturnPLAc As Double, ByVal strPatNo As String, ByVal strSubPatNo As String, ByRef pOutServiceTax As Decimal, ByRef pOutServTaxInfo As String, ByRef pOutServiceTaxVouchInfo As String, Optional ByVal pNoofBook As Integer = 0, Optional ByVal pPages As Integer = 0) As Decimal
        Dim dblLPLAc As Double
        Dim lngVType As Integer
        Dim vWorkingDate As Object
        Dim objChgCalc As bChargeCalc
        Dim dblAbChgAcNo As Double
        Try
            objChgCalc = New bChargeCalc
            lngVType = Val(Strings.Mid(dblAcNo, 1, 4))
            vWorkingDate = FetchWorkingDate(0)
            getChequeBookPostageChgs = objChgCalc.GetRunTimeChgForPatternSubPattern((dblAcNo), EnumCharges.ChargesEnum.chgChequebookPostageCharges, strPatNo, strSubPatNo, dblLPLAc, lgTotalLeafs, pPages, 0, False, False, 0, pOutServiceTax, pOutServTaxInfo, pOutServiceTaxVouchInfo, 0, False, pNoofBook, 0)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getChequeBookPostageChgs", gModuleName)
        Finally
            objChgCalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when clear balance plus flexi balance plus drawing power, minus the charge and
    ''' the frozen amount, is negative. With clear 50, flexi 0, drawing power 0, a charge of 100 and
    ''' nothing frozen, the result is -50, so it returns True with a shortage message showing 50.00.
    ''' Frozen status only sets a message, and an unknown account returns False.
    ''' </summary>
    Private Function IsBalanceShort(ByVal pAcNo As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object) As Boolean
        ''<Return False-> Balance Available else Shortage.>
        Dim crAvailBal As Decimal
        Dim objAc As bAccounts
        Dim objAcM As bAccountMaster
        Dim blnRetVal As Boolean
        Try
            objAc = New bAccounts
            blnRetVal = objAc.GetRecord(pAcNo)
            If blnRetVal Then
                objAcM = objAc.AccountMaster
                If objAc.Status = AccountStatusEnum.Frozen Then
                    sOutAcMsg = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0261") & "|"  '"A/C FREEZED"
                End If
                crAvailBal = objAcM.ClearBalance + objAcM.FlexiBalance + objAcM.DrawingPower - pChgAmt - objAcM.FreezingAmount
                If crAvailBal < 0 Then
                    IsBalanceShort = True
                    sOutAcMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0262"), Math.Abs(crAvailBal).ToString("0.00")) ' shortage 
                End If
                objAcM = Nothing
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBalanceShort", gModuleName)
        Finally
            objAc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts the issue charge as a credit to the account from GetPlAcNoForChg and a debit to the
    ''' customer account. Nothing happens unless both the amount and that account are positive. If a
    ''' simulated debit would not pass, the part above the available balance becomes a pending
    ''' charge, and only the available part is posted.
    ''' </summary>
    Public Function GenerateChargesVouchers(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal lgLeafs As Integer, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal crChgAmt As Decimal, ByVal crActualAmt As Decimal, Optional ByVal pSuper As Integer = 0, Optional ByVal pRefNo As Integer = 0) As Boolean
        Dim objChgCalc As bChargeCalc
        Dim strAcMsg As String = ""
        Dim vWorkingDate As Object
        Dim objDT As bDailyTransactions
        Dim lngPlAc As Double
        Dim crChgAmtAvailable As Decimal
        Try
            GenerateChargesVouchers = False
            vWorkingDate = FetchWorkingDate(lgBranchId)
            objChgCalc = New bChargeCalc
            lngPlAc = objChgCalc.GetPlAcNoForChg(EnumCharges.ChargesEnum.chgChequebookIssueCharges, dblAcNo, 0)
            ' A zero charge or a zero charge account returns False with no vouchers and no pending
            ' entry.
            If crChgAmt > 0 And lngPlAc > 0 Then
                ''Check The Balance to Provision for the Charges 
                If Not IsBalAvailableForChg(dblAcNo, crChgAmt, vWorkingDate, lgOpr) Then
                    ' With a charge of 100 and 30 available, 70 becomes pending and 30 is posted.
                    ' With nothing available, the whole 100 is pending, no voucher is written, and
                    ' the method still returns True.
                    If Not BalanceAvailForChqBkChg(dblAcNo, strAcMsg, crChgAmt, crChgAmtAvailable) Then
                        MarkPendingChgForChqBkChg(lgBranchId, dblAcNo, vWorkingDate, lngPlAc, crChgAmt - crChgAmtAvailable, EnumCharges.ChargesEnum.chgChequebookIssueCharges, vWorkingDate, lgTerminalNo, (crChgAmt - crChgAmtAvailable), pSuper, lgOpr, pRefNo, strAcMsg)
                        crChgAmt = crChgAmtAvailable
                    End If
                End If
                ' This test is repeated because the balance fallback may have lowered the amount
                ' to 0.
                If crChgAmt > 0 Then
                    objDT = New bDailyTransactions
                    With objDT
                        .BranchCode = lgBranchId
                        .AcNo = lngPlAc  ''PL AC NO
                        .CurrencyCode = gAcCurrency(dblAcNo)
                        .CrDr = TransactionNatureEnum.Credit ''Credit
                        .Amount = crChgAmt
                        .TrnType = 15
                        .BranchCode = lgBranchId
                        ' OperatorID takes pSuper and Supervisor takes lgOpr.
                        ' PassRejectForCustomerDespatch passes its supervisor as lgOpr and the
                        ' inward record's operator as pSuper.
                        .OperatorID = pSuper
                        .Supervisor = lgOpr
                        .TrnProcessType = 5
                        .SystemGenerated = 1
                        .ChequeDate = vWorkingDate
                        .EntryNode = lgTerminalNo
                        .AuthorisationNode = lgTerminalNo
                        .AuthorisationTime = Now
                        .ActualCharge = crActualAmt
                        .Particulars = "Cheque Book Isssue Charges:Acno #" & dblAcNo
                        .VoucherType = VoucherTypesEnum.enuPL_ChargesVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.PostageCharges 'iGL global const (as bChequeBookStockTrnHO)
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' The credit voucher's TrnAuto goes into the message before it is cleared
                        ' for the second insert.
                        VoucherGenMsg = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0264"), .TrnAuto, crChgAmt) & "|"
                        ' With TrnAuto cleared, the same object is inserted again as a separate
                        ' debit voucher on the customer account, keeping the amount, branch, dates
                        ' and nodes.
                        .TrnAuto = 0
                        .AcNo = dblAcNo
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnProcessType = 5
                        .Particulars = "Cheque Book Issue Charges"
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' The batch and scroll of the debit voucher are kept for
                        ' GeneratePostageChargesVouchers.
                        mTDBatchNumber = .TDBatchNumber
                        mScroll = .ScrollID
                        VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0265"), .TrnAuto, crChgAmt) & "|" & strAcMsg
                    End With
                End If
                GenerateChargesVouchers = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateChargesVouchers", gModuleName)
        Finally
            objDT = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds an unsaved debit of pChgAmt against pAcno, dated the working date and stamped with
    ''' the account's own branch and currency. It returns whatever IsPassing reports for it.
    ''' GenerateChargesVouchers treats False as the cue to work out the available balance itself.
    ''' </summary>
    Private Function IsBalAvailableForChg(ByVal pAcno As Object, ByVal pChgAmt As Object, ByVal vWorkingDate As Date, ByVal pOpr As Integer) As Boolean
        ''<Return True-> Balance not avail in acno or bal short avail else bal avail for all chgs . >
        Dim objDT As bDailyTransactions
        Try
            IsBalAvailableForChg = False
            objDT = New bDailyTransactions
            With objDT
                .AcNo = pAcno
                .TrnDate = vWorkingDate
                .TrnType = 6
                .Amount = pChgAmt
                .VoucherType = VoucherTypesEnum.enuPL_ChargesVoucher
                .VoucherTakenFrom = ModuleTypesEnum.PostageCharges 'iGL global const (as bChequeBookStockTrnHO)
                .ChequeDate = vWorkingDate
                .ChequeNumber = 0
                .CrDr = TransactionNatureEnum.Debit
                .Particulars = "Cheque Charges"
                .OperatorID = pOpr
                .Supervisor = pOpr
                .EntryNode = 1
                .EntryTime = Now
                .ScrollID = 1
                .TrnProcessType = 5
                .BranchCode = gBranchCode(pAcno)
                .CurrencyCode = gAcCurrency(pAcno)
                IsBalAvailableForChg = .IsPassing(0, pOpr, "")
            End With

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBalAvailableForChg", gModuleName)
        Finally
            objDT = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when the available balance covers pChgAmt; that balance is clear plus flexi
    ''' plus drawing power minus the frozen amount, floored at 0. Otherwise crAvailBal tells the
    ''' caller how much can be charged now. If CheckBalanceForPendingCharges is True, it is forced
    ''' to 0 so the whole charge goes pending. An unknown account returns False and leaves
    ''' crAvailBal untouched.
    ''' </summary>
    Private Function BalanceAvailForChqBkChg(ByVal pAcno As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object, ByRef crAvailBal As Decimal) As Boolean
        ''<Return False-> Balance Not Available & sOutAcMsg contains the msg else Balance Available>
        Dim objAc As bAccounts
        Dim objAcM As bAccountMaster
        Dim objBnkParam As bBankParameters
        Try
            BalanceAvailForChqBkChg = False
            objAc = New bAccounts
            BalanceAvailForChqBkChg = objAc.GetRecord(pAcno)
            If Not BalanceAvailForChqBkChg Then ''The A/c Var Didn't Contain the acno.Might be invalid acno.
                sOutAcMsg = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0527") & "|"  '"Invalid Account No" 
                BalanceAvailForChqBkChg = False
                Exit Function
            End If
            objAcM = objAc.AccountMaster
            ' With clear 20, flexi 0, drawing power 0 and 50 frozen, the sum is -30, which is
            ' floored to 0 before the comparison.
            crAvailBal = objAcM.ClearBalance + objAcM.FlexiBalance + objAcM.DrawingPower - objAcM.FreezingAmount
            If crAvailBal < 0 Then crAvailBal = 0
            If crAvailBal < pChgAmt Then
                objBnkParam = New bBankParameters
                If objBnkParam.CheckBalanceForPendingCharges = True Then crAvailBal = 0
                sOutAcMsg = sOutAcMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0528"), crAvailBal - pChgAmt) & "|"
                BalanceAvailForChqBkChg = False
                Exit Function
            End If
            objAcM = Nothing
            BalanceAvailForChqBkChg = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BalanceAvailForChqBkChg", gModuleName)
        Finally
            objAc = Nothing
            objBnkParam = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Records the uncollected part of a charge in bPendingCharges with TrnType 15, using the same
    ''' figure for Amount and PendingAmount. It then flags the service tax log rows for pRefNo on
    ''' that branch and date through MarkDelStatusForPendingCharges, and appends the pending amount
    ''' to strAcMsg. pOpr and pSpr receive the same values as the voucher's OperatorID and
    ''' Supervisor.
    ''' </summary>
    Private Function MarkPendingChgForChqBkChg(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pTrnDate As Object, ByVal pPLAc As Double, ByVal pChgAmt As Decimal, ByVal pChargesNo As EnumCharges.ChargesEnum, ByVal pChgDate As Object, ByVal pEntryNode As Integer, ByVal pPendingAmt As Decimal, ByVal pOpr As Integer, ByVal pSpr As Integer, ByVal pRefNo As Integer, ByRef strAcMsg As String) As Boolean
        ''Stores The Pending Chgs for A/c , Can be Called from Chg,Chq,Fund And Security Trn Interaces.
        Dim objPending As bPendingCharges
        Dim objServiceTaxApplyLog As dSTaxApplyLog
        Try
            objPending = New bPendingCharges
            With objPending
                .Acno = pAcno
                .BranchCode = pBranchId
                .PLAcNo = pPLAc
                .Amount = pChgAmt
                .ChargesNo = pChargesNo
                .ChargesDate = pChgDate
                .EntryNode = pEntryNode
                .PendingAmount = pPendingAmt
                .OperatorID = pOpr
                .Supervisor = pSpr
                .TrnType = 15
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            objServiceTaxApplyLog = New dSTaxApplyLog
            objServiceTaxApplyLog.MarkDelStatusForPendingCharges(pBranchId, pTrnDate, pRefNo, pAcno)
            strAcMsg = strAcMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0263"), pChgAmt) '<Chgs Pending for Amt.Rs =;pChgAmt>
            MarkPendingChgForChqBkChg = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPendingChgForChqBkChg", gModuleName)
        End Try
    End Function
    Private Function getWaivedCharges(ByVal dblAcNo As Double, ByVal vTrnDate As Object, ByVal iChgType As EnumCharges.ChargesEnum, ByVal crCalcAmount As Decimal) As Decimal
        Dim objChgWaiver As bChargesWaiver
        Try
            objChgWaiver = New bChargesWaiver
            If objChgWaiver.GetRecordByAcno_ChgType_Date(dblAcNo, vTrnDate, iChgType) Then
                If objChgWaiver.Percentage > 0 Then
                    getWaivedCharges = crCalcAmount - (crCalcAmount * objChgWaiver.Percentage / 100)
                End If
                If objChgWaiver.FlatAmount > 0 Then
                    getWaivedCharges = objChgWaiver.FlatAmount
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getWaivedCharges", gModuleName)
        Finally
            objChgWaiver = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through listing the branch's books dispatched on vrDispatchDate, for acknowledgement.
    ''' </summary>
    Public Function GetListForAcknowledgement(ByVal vrDispatchDate As Object, ByVal lgBranchId As Integer) As DataTable
        Dim objDispatchDetail As dChequeBookStockTrnBr
        Try
            objDispatchDetail = New dChequeBookStockTrnBr
            GetListForAcknowledgement = objDispatchDetail.GetListForAcknowledgement(vrDispatchDate, lgBranchId)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcknowledgement", gModuleName)
        Finally
            objDispatchDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the string of auto numbers to the data layer as it stands and returns its result.
    ''' </summary>
    Public Function MarkAcknowledgement(ByVal strAutoNos As String) As Boolean
        Dim objDispatchDetail As dChequeBookStockTrnBr
        Try
            objDispatchDetail = New dChequeBookStockTrnBr
            MarkAcknowledgement = objDispatchDetail.MarkAcknowledgement(strAutoNos)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAcknowledgement", gModuleName)
        Finally
            objDispatchDetail = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the row matching branch, account, series, start number and pages into rsMain and the
    ''' properties. Returns False, with the properties untouched, when nothing matches.
    ''' </summary>
    Public Function GetUniqueRecordByParam(ByVal lgBranchCode As Integer, ByVal dblAcNo As Double, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal intPages As Short) As Boolean
        Dim objChqBk As dChequeBookStockTrnBr
        Try
            objChqBk = New dChequeBookStockTrnBr
            rsMain = objChqBk.GetUniqueRecordByParam(lgBranchCode, dblAcNo, strSeries, lgStartNo, intPages)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetUniqueRecordByParam = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUniqueRecordByParam", gModuleName)
        Finally
            objChqBk = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the book through GetRecordForDeletionMarking and saves a new status. intInd 1 gives
    ''' Status 9. intInd 2 gives Status 1, or Status 0 with a detached account when bUnMarkAc_CustNo
    ''' is True. Any other intInd saves the loaded row unchanged. Returns True when no record is
    ''' found, because the result starts True and only the save overwrites it.
    ''' </summary>
    Public Function MarkUnMarkChequeBookDelete(ByVal intInd As Short, ByVal lgBranchCode As Integer, ByVal dblAcNo As Double, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal intPages As Short) As Boolean
        MarkUnMarkChequeBookDelete = True
        Try
            If GetRecordForDeletionMarking(intInd, lgBranchCode, dblAcNo, strSeries, lgStartNo, intPages) Then
                If intInd = 1 Then ''Mark
                    mvarStatus = 9
                    mvarCurrencyCode = CurrencyCode
                ElseIf intInd = 2 Then ''UnMark
                    mvarStatus = 1
                    '' Is Be Used In Case ,The Underlying A/c is being Marked/UnMarked
                    If bUnMarkAc_CustNo = True Then
                        ' FillRs turns these zeros and empty strings into NULL, except Status,
                        ' which is stored as 0. The dispatch date is set to DBNull directly.
                        mvarStatus = 0
                        mvarAcno = 0
                        mvarCustCode = 0
                        mvarDispatchAuthorised = 0
                        mvarDispatchBy = 0
                        mvarDispatchDate = DBNull.Value
                        mvarDispatchThru = ""
                        mvarDispatchRegNo = ""
                    End If
                End If
                MarkUnMarkChequeBookDelete = InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkUnMarkChequeBookDelete", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sets Status 9 on the matching branch rows, fetched with False as the in-transit flag. It
    ''' then inserts a bLostInwardChqTrn record for the range with RemarksForLost, which
    ''' PassRejectForLostEntry later authorises. Nothing is written when no rows match, and the
    ''' result is that of the last insert.
    ''' </summary>
    Public Function MarkLostAtBranchLevel() As Boolean
        Dim objChqBkSD As dChequeBookStockTrnBr
        Dim rsMarkLost As DataTable
        Dim objLostTrn As bLostInwardChqTrn
        Try
            Dim rsDpLost As DataRow
            Dim vOpenDate As Object
            objChqBkSD = New dChequeBookStockTrnBr
            vOpenDate = FetchWorkingDate(0)
            rsMarkLost = objChqBkSD.GetListToMarkLostAtBranchLevel(BranchCode, Pages, Series, StartPage, lngNoOfBooks, False, CurrencyCode)
            If rsMarkLost.Rows.Count > 0 Then
                For Each rsDpLost In rsMarkLost.Rows
                    rsDpLost("Status") = 9
                Next
                MarkLostAtBranchLevel = objChqBkSD.InsertUpdateRecord(rsMarkLost)
                objLostTrn = New bLostInwardChqTrn
                With objLostTrn
                    .BranchCode = BranchCode
                    .EntryDate = vOpenDate
                    .StartNo = StartPage
                    .Pages = Pages
                    .Series = Series
                    .NoofBooks = lngNoOfBooks
                    .OperatorID = lngUserID
                    .ReferStr = RemarksForLost
                    .CurrencyCode = CurrencyCode
                    MarkLostAtBranchLevel = .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkLostAtBranchLevel", gModuleName)
        Finally
            objChqBkSD = Nothing
            rsMarkLost = Nothing
            objLostTrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises a lost entry. Both outcomes stamp Authorised and AuthoDate and save the entry
    ''' first. A reject also sets the entry's Status to 9 and restores the branch rows. A pass
    ''' raises a stock indent referenced by the entry id. An unknown id returns False.
    ''' </summary>
    Public Function PassRejectForLostEntry(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As TransactionPassRejectEnum) As Boolean
        Dim objLostTrn As dLostInwardChqTrn
        Dim objChqBkSD As dChequeBookStockTrnBr
        Dim blnRetVal As Boolean
        Dim rsLostTrn As DataTable
        Dim rsbrLost As DataTable
        Dim rsDpLost As DataRow
        Dim vOpenDate As Object
        Dim objChqBkIndent As bChequeBookIndentTrn
        Try
            vOpenDate = FetchWorkingDate(0)
            objChqBkSD = New dChequeBookStockTrnBr
            objLostTrn = New dLostInwardChqTrn
            rsLostTrn = objLostTrn.GetRecord(lgAuto)
            If rsLostTrn.Rows.Count <> 0 Then
                rsLostTrn.Rows(0)("AuthoDate") = vOpenDate
                rsLostTrn.Rows(0)("Authorised") = 1
                If intPassReject = TransactionPassRejectEnum.Reject Then
                    rsLostTrn.Rows(0)("Status") = 9
                End If
                blnRetVal = objLostTrn.InsertUpdateRecord(rsLostTrn)
                If intPassReject = TransactionPassRejectEnum.Reject Then
                    rsbrLost = objChqBkSD.GetListToMarkLostAtBranchLevel(rsLostTrn.Rows(0)("BranchCode"), rsLostTrn.Rows(0)("Pages"), rsLostTrn.Rows(0)("Series"), rsLostTrn.Rows(0)("StartNo"), rsLostTrn.Rows(0)("NoofBooks"), True, "")
                    If rsbrLost.Rows.Count <> 0 Then
                        For Each rsDpLost In rsbrLost.Rows
                            ' Rows fetched with True and an empty currency are set to 1 on
                            ' rejection, whatever their status was before the lost marking.
                            rsDpLost("Status") = 1
                        Next
                        blnRetVal = objChqBkSD.InsertUpdateRecord(rsbrLost)
                    End If
                Else
                    objChqBkIndent = New bChequeBookIndentTrn
                    objChqBkIndent.CreateNewStockIndent(rsLostTrn.Rows(0)("BranchCode"), rsLostTrn.Rows(0)("Pages"), ChequeType, vOpenDate, enChqStationaryType.Cheque, "", "", 0, iSpr, "LostInwardChqTrn:" & lgAuto)
                    objChqBkIndent = Nothing
                End If
                PassRejectForLostEntry = blnRetVal
            Else
                PassRejectForLostEntry = False
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForLostEntry", gModuleName)
        Finally
            objChqBkSD = Nothing
            rsLostTrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through listing series at the branch that can be entered as lost for the given page
    ''' size.
    ''' </summary>
    Public Function GetAvailableSeriesForLostEntry(ByVal intPages As Short, ByVal lgBranchId As Integer) As DataTable
        Dim objChqBkD As dChequeBookStockTrnBr
        Try
            objChqBkD = New dChequeBookStockTrnBr
            GetAvailableSeriesForLostEntry = objChqBkD.GetAvailableSeriesForLostEntry(intPages, lgBranchId)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableSeriesForLostEntry", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Flags the range as loose with indicator 1, in both the branch stock and
    ''' dChequeBookStockTrnHO. It then queues a bLooseChequeQueue entry, which
    ''' PassRejectForLooseCheque authorises. The return value reflects only the
    ''' dChequeBookStockTrnHO call.
    ''' </summary>
    Public Function MarkAsLooseChequeBook() As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim objChqBkDStHO As dChequeBookStockTrnHO
        Dim objLooseChqQ As bLooseChequeQueue
        Dim rsChqBkStock As DataTable
        Dim rsStock As DataRow
        Dim strErrorMsg As String
        Try
            objChqBkStD = New dChequeBookStockTrnBr
            objChqBkDStHO = New dChequeBookStockTrnHO
            objLooseChqQ = New bLooseChequeQueue
            MarkAsLooseChequeBook = objChqBkStD.Mark_UnMarkChequeBooksAsLoose(1, BranchCode, Pages, Series, StartPage, lngNoOfBooks)
            MarkAsLooseChequeBook = objChqBkDStHO.Mark_UnMarkChequeBooksAsLoose(1, BranchCode, Pages, Series, StartPage, lngNoOfBooks)
            With objLooseChqQ
                .BranchCode = BranchCode
                .StartNo = StartPage
                .Pages = Pages
                .Series = Series
                .NoofBooks = lngNoOfBooks
                .OperatorID = lngUserID
                .InsertUpdateRecord(DataUpdateEnum.Insert)
            End With
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsLooseChequeBook", gModuleName)
        Finally
            objChqBkStD = Nothing
            objChqBkDStHO = Nothing
            objLooseChqQ = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Checks a loose-cheque request. Pages 0 replaces ErrorStr; later failures append. The start
    ''' number is checked only when StartPage and Pages are both positive. The stock query runs even
    ''' after earlier failures and must return at least lngNoOfBooks rows; for example, 4 books
    ''' against 3 rows fails.
    ''' </summary>
    Public Function IsValidForLooseCheque() As Boolean
        Dim objChqBkStD As dChequeBookStockTrnBr
        Dim rsChqStock As DataTable
        Dim strErrorMsg As String
        Try
            objChqBkStD = New dChequeBookStockTrnBr
            IsValidForLooseCheque = True
            If Pages = 0 Then
                IsValidForLooseCheque = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0266") & "|" ''Pages Can Not Be 0
            End If
            If BranchCode = 0 Then
                IsValidForLooseCheque = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0267") & "|" ''Branch Code Can Not Be 0
            End If
            If StartPage = 0 Then
                IsValidForLooseCheque = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0268") & "|" ''Start No Starts From 1
            End If
            If StartPage > 0 And Pages > 0 Then
                If Not ValidStartNo(StartPage, Pages) Then
                    IsValidForLooseCheque = False
                End If
            End If
            If lngNoOfBooks = 0 Then
                IsValidForLooseCheque = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0269") & "|" ''No of Books Not Provided
            End If
            rsChqStock = objChqBkStD.IsStockAvailableLooseChequeBk(BranchCode, Pages, Series, StartPage, lngNoOfBooks)
            If rsChqStock.Rows.Count = 0 Then
                IsValidForLooseCheque = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0270") & "|" ''Stock Not Available For Issue
                Exit Function
            End If
            If rsChqStock.Rows.Count < lngNoOfBooks Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0260") & "|" ''Insufficient Stock In Branch
                IsValidForLooseCheque = False
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForLooseCheque", gModuleName)
        Finally
            rsChqStock = Nothing
            objChqBkStD = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises a queued loose-cheque request, and the maker may not pass their own entry. A
    ''' reject unflags the range at both stock levels with indicator 2 and sets Status 9. A pass
    ''' creates one bLooseChequeBook record per book. Both outcomes stamp Authorised, the date and
    ''' the supervisor, then save the queue entry and return that result; an unknown pAutoNo returns
    ''' False.
    ''' </summary>
    Public Function PassRejectForLooseCheque(ByVal intPassRej As TransactionPassRejectEnum, ByVal pAutoNo As Integer, ByVal pSpr As Short) As Boolean
        Dim objLooseChqBk As bLooseChequeBook
        Dim objLooseChqBkQueue As bLooseChequeQueue
        Dim objChqBkStBrD As dChequeBookStockTrnBr
        Dim objChqBkStHOD As dChequeBookStockTrnHO
        Dim shtCount As Short
        Try
            objLooseChqBkQueue = New bLooseChequeQueue
            objLooseChqBk = New bLooseChequeBook
            PassRejectForLooseCheque = False
            If objLooseChqBkQueue.GetRecord(pAutoNo) Then
                'Can't pass a cheque book entry created by the same user
                If intPassRej = TransactionPassRejectEnum.Pass Then
                    If objLooseChqBkQueue.OperatorID = pSpr Then
                        PassRejectForLooseCheque = False
                        ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0244") & "|" ''Created By You
                        Exit Function
                    End If
                End If

                If intPassRej = TransactionPassRejectEnum.Reject Then
                    objChqBkStBrD = New dChequeBookStockTrnBr
                    objChqBkStHOD = New dChequeBookStockTrnHO
                    With objLooseChqBkQueue
                        objChqBkStBrD.Mark_UnMarkChequeBooksAsLoose(2, .BranchCode, .Pages, .Series, .StartNo, .NoofBooks)
                        objChqBkStHOD.Mark_UnMarkChequeBooksAsLoose(2, .BranchCode, .Pages, .Series, .StartNo, .NoofBooks)
                        .Status = 9
                    End With
                End If
                With objLooseChqBkQueue
                    .Authorised = 1
                    .AuthoriseDate = FetchWorkingDate(.BranchCode)
                    .Supervisor = pSpr
                    If intPassRej = TransactionPassRejectEnum.Pass Then ''Add To cheque Book
                        ' Book n starts at StartNo + (n - 1) * Pages, so StartNo 1001 with 25
                        ' pages gives 1001, 1026 and 1051 for three books. PaidInd is a string of
                        ' Pages zero characters, one per leaf.
                        For shtCount = 1 To .NoofBooks
                            objLooseChqBk.BranchCode = .BranchCode
                            objLooseChqBk.Series = .Series
                            objLooseChqBk.StartPage = .StartNo + ((shtCount - 1) * .Pages)
                            objLooseChqBk.Pages = .Pages
                            objLooseChqBk.Authorised = 1
                            objLooseChqBk.IssueDate = FetchWorkingDate(.BranchCode)
                            objLooseChqBk.IssueOperator = .OperatorID
                            objLooseChqBk.IssueSupervisor = .Supervisor
                            objLooseChqBk.PaidInd = New String("0"c, .Pages)
                            objLooseChqBk.InsertUpdateRecord(DataUpdateEnum.Insert)
                        Next
                    End If
                End With
                PassRejectForLooseCheque = objLooseChqBkQueue.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForLooseCheque", gModuleName)
        Finally
            objChqBkStBrD = Nothing
            objChqBkStHOD = Nothing
            objLooseChqBkQueue = Nothing
            objLooseChqBk = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the stock row that the data layer matches to the branch, cheque number and alpha, and
    ''' fills the properties. pChequeNumber is ByRef, so any change the data layer makes reaches the
    ''' caller.
    ''' </summary>
    Public Function GetRecordForTransaction(ByVal pBranchId As Integer, ByRef pChequeNumber As Integer, ByVal pChequeAlpha As String) As Boolean

        Dim objChequeBook As dChequeBookStockTrnBr
        Try
            objChequeBook = New dChequeBookStockTrnBr
            rsMain = objChequeBook.GetRecordForTransaction(pBranchId, pChequeNumber, pChequeAlpha)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordForTransaction = True
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForTransaction", gModuleName)
        Finally
            objChequeBook = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs the lost-marking stock query and requires at least as many rows as books. Both the
    ''' count sent to the query and the count compared are taken from the lngNoOfBooks field, not
    ''' from lgNoofBooks.
    ''' </summary>
    Public Function IsStockAvailForLost(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal strSeries As String, ByVal lgStartNo As Integer, ByVal lgNoofBooks As Integer, ByVal bInTransit As Boolean) As Boolean
        'Checks whether the stock is available for lost marking at branch level
        '                OR at stock in transit level
        Dim objChequeBook As dChequeBookStockTrnBr
        Dim rsStock As DataTable
        Dim sOuterr As String
        Try
            IsStockAvailForLost = True
            objChequeBook = New dChequeBookStockTrnBr
            rsStock = objChequeBook.IsStockAvailForLost(lgBranchId, intPages, strSeries, lgStartNo, lngNoOfBooks, bInTransit)
            If rsStock.Rows.Count = 0 Then
                IsStockAvailForLost = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0271") & "|" 'Stock Not Available 
                Exit Function
            End If
            If rsStock.Rows.Count < lngNoOfBooks Then
                IsStockAvailForLost = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0260") & "|" ''Insufficient Stock In Branch
                IsStockAvailForLost = False
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStockAvailForLost", gModuleName)
        Finally
            objChequeBook = Nothing
            rsStock = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Detail check before MarkLostAtBranchLevel. Field tests accumulate, an empty Series replaces
    ''' ErrorStr, and the start number is validated only when non-zero. The stock query runs only
    ''' when everything passed, with bBranchInventory sent as the in-transit flag.
    ''' </summary>
    Public Function IsValidForLostDtl(ByVal bBranchInventory As Boolean) As Boolean
        Dim blnRetVal As Boolean = True
        Dim sOutErr As String
        Dim vWorkingDate As Object
        Try
            vWorkingDate = FetchWorkingDate(BranchCode)
            If Series = "" Then
                blnRetVal = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0249") & "|"
            End If
            If StartPage = 0 Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0272") & "|"
            ElseIf Not ValidStartNo(StartPage, Pages) Then
                blnRetVal = False
            End If
            If lngNoOfBooks = 0 Then
                blnRetVal = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0251") & "|"
            End If
            If blnRetVal Then
                blnRetVal = IsStockAvailForLost(BranchCode, Pages, Series, StartPage, lngNoOfBooks, bBranchInventory)
                If Not blnRetVal Then
                    Return blnRetVal
                End If
            End If
            Return blnRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForLostDtl", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the row the data layer picks for the mark indicator, branch, account, series, start
    ''' and pages into rsMain and the properties. This readies it for InsertUpdateRecord(Update) in
    ''' MarkUnMarkChequeBookDelete.
    ''' </summary>
    Public Function GetRecordForDeletionMarking(ByVal pMarkInd As Short, ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pSeries As String, ByVal pStartNo As Integer, ByVal iPages As Short) As Boolean
        Dim objChqBkD As dChequeBookStockTrnBr
        Try
            objChqBkD = New dChequeBookStockTrnBr
            rsMain = objChqBkD.GetRecordForDeletionMarking(pMarkInd, pBranchCode, pAcNo, pSeries, pStartNo, iPages)
            If rsMain.Rows.Count = 0 Then
                GetRecordForDeletionMarking = False
                Exit Function
            End If
            FillProperties()
            GetRecordForDeletionMarking = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDeletionMarking", gModuleName)
        Finally
            objChqBkD = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one service tax log row per record in ServiceTaxVouchInfo, each carrying branch,
    ''' reference date and reference number. The loop stops at UBound - 1, so text after the last
    ''' pipe is ignored. For example, 'a|b|' splits into three parts and writes two rows, and a
    ''' string with no pipe writes none. Fields are read by position after splitting on carets, so
    ''' each record needs six.
    ''' </summary>
    Private Function ApplyServiceTaxLog(ByVal pUpdateMode As DataUpdateEnum, ByVal pAcNo As Double, ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer, ByVal pUserId As Integer, ByVal pTerminalId As Integer) As Boolean
        ' After calculating the charges Apply the ServiceTax to the charge if applicable
        '<input parameter>
        ' pUpdateMode : Passed parameter as Insertion or Updation 
        ' pAcNo : A/C Number of the Trn (will be "" for non acounts)
        ' pBranchId : Branch of the Trn
        ' pRefDate : Doc/Trn Date (Application date for logs earlier)
        ' pRefNo : Doc No that is the key reference for application
        ' pTerminal : Terminal no
        ' pCharges : ServiceTax Voucher Info with Max 3 fields of type ST chg ^ Amount to be passed ^ Base Amt (For more than 1 type of charge)
        '************************************************
        '<output parameter>
        ' EMPTY mvarSTaxVouchInfo : After applying the ServiceTax control breaks to the caller after raising the errr as nec
        Dim lint As Short
        Dim objServiceTaxApplyLog As bSTaxApplyLog
        Dim objSTaxApplyLogD As dSTaxApplyLog
        Try
            Dim strTemp() As String
            ApplyServiceTaxLog = Nothing
            objServiceTaxApplyLog = New bSTaxApplyLog
            Dim vMultiChg As Object
            Dim vChgInfo As Object
            vMultiChg = Split(ServiceTaxVouchInfo, "|")
            For lint = 0 To UBound(vMultiChg) - 1
                vChgInfo = Split(vMultiChg(lint), "^")
                With objServiceTaxApplyLog
                    .BranchCode = pBranchId
                    .RefDate = pRefDate
                    .RefNo = pRefNo
                    ' Position 3 feeds both Amount and Charges: Amount goes through Val, while
                    ' Charges takes the raw text.
                    .Amount = Val(vChgInfo(3)) 'ChgAmt
                    .ChargesType = Val(vChgInfo(0)) 'ChgType
                    .PatternNo = Val(vChgInfo(1))
                    .TaxCode = Val(vChgInfo(2))
                    .Charges = vChgInfo(3) 'ChgAmt
                    .LedgerCode = Val(vChgInfo(4))
                    .PLAcNo = Val(vChgInfo(5))
                    .PartyAcno = pAcNo
                    .TerminalID = pTerminalId
                    .OprRunDate = Now
                    .OprUserId = pUserId
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            Next
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        Finally
            objSTaxApplyLogD = Nothing
            objServiceTaxApplyLog = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as ApplyServiceTaxLog, but reads ServiceTaxVouchInfoPostage.
    ''' </summary>
    Private Function ApplyServiceTaxLogPostage(ByVal pUpdateMode As DataUpdateEnum, ByVal pAcNo As Double, ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer, ByVal pUserId As Integer, ByVal pTerminalId As Integer) As Boolean
        ' After calculating the charges Apply the ServiceTax to the charge if applicable
        '<input parameter>
        ' pUpdateMode : Passed parameter as Insertion or Updation 
        ' pAcNo : A/C Number of the Trn (will be "" for non acounts)
        ' pBranchId : Branch of the Trn
        ' pRefDate : Doc/Trn Date (Application date for logs earlier)
        ' pRefNo : Doc No that is the key reference for application
        ' pTerminal : Terminal no
        ' pCharges : ServiceTax Voucher Info with Max 3 fields of type ST chg ^ Amount to be passed ^ Base Amt (For more than 1 type of charge)
        '************************************************
        '<output parameter>
        ' EMPTY mvarSTaxVouchInfo : After applying the ServiceTax control breaks to the caller after raising the errr as nec
        Dim lint As Short
        Dim objServiceTaxApplyLog As bSTaxApplyLog
        Dim objSTaxApplyLogD As dSTaxApplyLog
        Try
            Dim strTemp() As String
            ApplyServiceTaxLogPostage = Nothing
            objServiceTaxApplyLog = New bSTaxApplyLog
            Dim vMultiChg As Object
            Dim vChgInfo As Object
            vMultiChg = Split(ServiceTaxVouchInfoPostage, "|")
            For lint = 0 To UBound(vMultiChg) - 1
                vChgInfo = Split(vMultiChg(lint), "^")
                With objServiceTaxApplyLog
                    .BranchCode = pBranchId
                    .RefDate = pRefDate
                    .RefNo = pRefNo
                    .Amount = Val(vChgInfo(3)) 'ChgAmt
                    .ChargesType = Val(vChgInfo(0)) 'ChgType
                    .PatternNo = Val(vChgInfo(1))
                    .TaxCode = Val(vChgInfo(2))
                    .Charges = vChgInfo(3) 'ChgAmt
                    .LedgerCode = Val(vChgInfo(4))
                    .PLAcNo = Val(vChgInfo(5))
                    .PartyAcno = pAcNo
                    .TerminalID = pTerminalId
                    .OprRunDate = Now
                    .OprUserId = pUserId
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
            Next
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", gModuleName)
        Finally
            objSTaxApplyLogD = Nothing
            objServiceTaxApplyLog = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Postage counterpart of GenerateChargesVouchers, with the same balance fallback and
    ''' pending-charge handling. It appends to VoucherGenMsg instead of replacing it and stamps both
    ''' vouchers with mTDBatchNumber and mScroll. Those stay 0 on a fresh instance unless
    ''' GenerateChargesVouchers posted first.
    ''' </summary>
    Private Function GeneratePostageChargesVouchers(ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal lgLeafs As Integer, ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal crChgAmt As Decimal, ByVal crActualAmt As Decimal, Optional ByVal pSuper As Integer = 0, Optional ByVal pRefNo As Integer = 0) As Boolean
        Dim objChgCalc As bChargeCalc
        Dim strAcMsg As String = ""
        Dim vWorkingDate As Object
        Dim objDT As bDailyTransactions
        Dim lngPlAc As Double
        Dim crChgAmtAvailable As Decimal
        Try
            GeneratePostageChargesVouchers = False
            vWorkingDate = FetchWorkingDate(lgBranchId)
            objChgCalc = New bChargeCalc
            lngPlAc = objChgCalc.GetPlAcNoForChg(EnumCharges.ChargesEnum.chgChequebookPostageCharges, dblAcNo, 0)
            If crChgAmt > 0 And lngPlAc > 0 Then
                ''Check The Balance to Provision for the Charges 
                If Not IsBalAvailableForChg(dblAcNo, crChgAmt, vWorkingDate, lgOpr) Then
                    If Not BalanceAvailForChqBkChg(dblAcNo, strAcMsg, crChgAmt, crChgAmtAvailable) Then
                        MarkPendingChgForChqBkChg(lgBranchId, dblAcNo, vWorkingDate, lngPlAc, crChgAmt - crChgAmtAvailable, EnumCharges.ChargesEnum.chgChequebookPostageCharges, vWorkingDate, lgTerminalNo, (crChgAmt - crChgAmtAvailable), pSuper, lgOpr, pRefNo, strAcMsg)
                        crChgAmt = crChgAmtAvailable
                    End If
                End If

                If crChgAmt > 0 Then
                    objDT = New bDailyTransactions
                    With objDT
                        .BranchCode = lgBranchId
                        .AcNo = lngPlAc  ''PL AC NO
                        .CurrencyCode = gAcCurrency(dblAcNo)
                        .CrDr = TransactionNatureEnum.Credit ''Credit
                        .Amount = crChgAmt
                        .TrnType = 15
                        .BranchCode = lgBranchId
                        .OperatorID = pSuper
                        .Supervisor = lgOpr
                        .TrnProcessType = 5
                        .SystemGenerated = 1
                        .ChequeDate = vWorkingDate
                        .EntryNode = lgTerminalNo
                        .AuthorisationNode = lgTerminalNo
                        .AuthorisationTime = Now
                        .ActualCharge = crActualAmt
                        .Particulars = "Cheque Book Postage Charges:Acno #" & dblAcNo
                        .VoucherType = VoucherTypesEnum.enuPL_ChargesVoucher
                        .VoucherTakenFrom = ModuleTypesEnum.PostageCharges 'iGL global const (as bChequeBookStockTrnHO)
                        ' Set before each insert so both postage vouchers land in the batch and
                        ' scroll recorded by the issue-charge debit.
                        .TDBatchNumber = mTDBatchNumber
                        .ScrollID = mScroll
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1410"), .TrnAuto, crChgAmt) & "|"
                        .TrnAuto = 0
                        .AcNo = dblAcNo
                        .CrDr = TransactionNatureEnum.Debit
                        .TrnProcessType = 5
                        .Particulars = "Cheque Book Postage Charges"
                        .TDBatchNumber = mTDBatchNumber
                        .ScrollID = mScroll
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1411"), .TrnAuto, crChgAmt) & "|" & strAcMsg
                    End With
                End If
                GeneratePostageChargesVouchers = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GeneratePostageChargesVouchers", gModuleName)
        Finally
            objDT = Nothing
        End Try
    End Function
End Class
