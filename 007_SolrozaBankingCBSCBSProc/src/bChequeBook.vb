' Manages one cheque book record. It loads the row from the dChequeBook data layer into rsMain,
' copies its columns into properties with FillProperties, and after callers change them writes
' them back with FillRs before InsertUpdateRecord saves the table. PaidInd holds one status digit
' per leaf; the default Status property reads it, and MarkPaid and ChequeStatusMarking write it.
' The validation methods collect pipe-separated messages in ErrorStr. Pass and Reject reload the
' record and set private flags, and InsertUpdateRecord reads those flags to run the
' issue-authorisation and deletion stages, which also touch stock, history and inward-cheque
' records.
Option Explicit On

''' <summary>
''' An instance holds one loaded record at a time. GetRecord, GetRecordForTransaction,
''' IsValidChequeNumber and Pass or Reject all replace rsMain and the record-backed properties, so
''' reusing an instance for a second book discards the first.
''' </summary>
Public Class bChequeBook
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name, so a rethrown error identifies where
    ''' it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBook"

    Private disposed As Boolean = False
    Private mvarAccountNm As String
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' IsValidAccount and IsValidDeleteChqBook read digits out of CStr(Acno). The value therefore
    ''' has to convert to a plain digit string.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarChequeAlpha As String
    Private mvarChequeNumber As Integer
    ''' <summary>
    ''' Number of leaves in the book. An insert uses it as the length of PaidInd, and IsValid uses
    ''' it as the step between consecutive books.
    ''' </summary>
    Private mvarPages As Short
    ''' <summary>
    ''' Only loaded and saved here. GetList recomputes its own used-page count per row from PaidInd.
    ''' </summary>
    Private mvarUsedPages As Short
    Private mvarIssuedDate As Object
    Private mvarIssuedOperator As Integer
    Private mvarIssuedSupervisor As Integer
    ''' <summary>
    ''' InsertUpdateRecord sets 9 when a delete request is raised, and resets it to 0 when that
    ''' request is rejected. IsValidDeleteChqBook refuses a book already at 9.
    ''' </summary>
    Private mvarIndicator As Short
    Private mvarRefDate As Object
    Private mvarRefOperator As Integer
    Private mvarRefSupervisor As Integer
    ''' <summary>
    ''' One character per leaf: the cheque numbered ChequeNumber is position 1, the next is position
    ''' 2, and so on.
    ''' </summary>
    Private mvarPaidInd As String
    ''' <summary>
    ''' While this is 0, Status reports NotAuthorised for every leaf. Pass on an issued book sets it
    ''' to 1, and raising a delete request sets it back to 0.
    ''' </summary>
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Number of consecutive books requested. IsValid requires it unless deleting, and probes each
    ''' book's first number for duplicates.
    ''' </summary>
    Private mvarTotalIssueBooks As Short

    ''' <summary>
    ''' Switches IsValid to the delete checks and InsertUpdateRecord to the deletion workflow.
    ''' FillProperties never touches it, so it survives a reload.
    ''' </summary>
    Private mvarDeleteChqBook As Boolean
    ''' <summary>
    ''' Set only by IsValidDeleteChqBook, when any leaf digit is not 0.
    ''' </summary>
    Private mvarFewUsedPgFound As Boolean

    'Chequebook Printing related fields
    Private mvarPrintStatus As Short
    Private mvarPrintOpr As Integer
    Private mvarPrintNode As Integer
    Private mvarPrintDate As Object

    ''' <summary>
    ''' Set only inside Pass and Reject just before they call InsertUpdateRecord, and cleared
    ''' afterwards. A direct call to InsertUpdateRecord therefore sees both False.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean

    Private mVarParticulars As String ' add for cheque book printing 15/05/2010
    Private mvarChequeType As Integer
    Private mvarChequeValidity As Integer
    ''' <summary>
    ''' Compared with 9999 when a pending delete is approved, to decide whether the branch stock
    ''' lookup runs.
    ''' </summary>
    Public LoggedInBranch As Integer


    ''' <summary>
    ''' Messages are appended, each ending with "|". IsValid and InsertUpdateRecord clear it first;
    ''' IsValidAccount and IsValidChequeNumber add to whatever is already there.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Table last returned by the data layer. FillProperties and FillRs read and write only its
    ''' first row.
    ''' </summary>
    Private rsMain As DataTable

    Public Property PrintStatus() As Short
        Get
            PrintStatus = mvarPrintStatus
        End Get
        Set(ByVal vNewValue As Short)
            mvarPrintStatus = vNewValue
        End Set
    End Property

    Public Property TotalIssueBooks() As Short
        Get
            TotalIssueBooks = mvarTotalIssueBooks
        End Get
        Set(ByVal vNewValue As Short)
            mvarTotalIssueBooks = vNewValue
        End Set
    End Property

    Public Property DeleteChqBook() As Boolean
        Get
            DeleteChqBook = mvarDeleteChqBook
        End Get
        Set(ByVal vNewValue As Boolean)
            mvarDeleteChqBook = vNewValue
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vNewValue As Integer)
            mvarBranchCode = vNewValue
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal vNewValue As Double)
            mvarAcno = vNewValue
        End Set
    End Property

    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal vNewValue As String)
            mvarChequeAlpha = vNewValue
        End Set
    End Property
    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal vNewValue As Integer)
            mvarChequeNumber = vNewValue
        End Set
    End Property
    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal vNewValue As Short)
            mvarPages = vNewValue
        End Set
    End Property
    Public Property UsedPages() As Short
        Get
            UsedPages = mvarUsedPages
        End Get
        Set(ByVal vNewValue As Short)
            mvarUsedPages = vNewValue
        End Set
    End Property
    Public Property IssuedDate() As Object
        Get
            IssuedDate = mvarIssuedDate
        End Get
        Set(ByVal vNewValue As Object)
            mvarIssuedDate = vNewValue
        End Set
    End Property
    Public Property IssuedOperator() As Integer
        Get
            IssuedOperator = mvarIssuedOperator
        End Get
        Set(ByVal vNewValue As Integer)
            mvarIssuedOperator = vNewValue
        End Set
    End Property
    Public Property IssuedSupervisor() As Integer
        Get
            IssuedSupervisor = mvarIssuedSupervisor
        End Get
        Set(ByVal vNewValue As Integer)
            mvarIssuedSupervisor = vNewValue
        End Set
    End Property
    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal vNewValue As Short)
            mvarIndicator = vNewValue
        End Set
    End Property
    Public Property RefDate() As Object
        Get
            RefDate = mvarRefDate
        End Get
        Set(ByVal vNewValue As Object)
            mvarRefDate = vNewValue
        End Set
    End Property
    Public Property RefOperator() As Integer
        Get
            RefOperator = mvarRefOperator
        End Get
        Set(ByVal vNewValue As Integer)
            mvarRefOperator = vNewValue
        End Set
    End Property
    Public Property RefSupervisor() As Integer
        Get
            RefSupervisor = mvarRefSupervisor
        End Get
        Set(ByVal vNewValue As Integer)
            mvarRefSupervisor = vNewValue
        End Set
    End Property
    Public Property PaidInd() As String
        Get
            PaidInd = mvarPaidInd
        End Get
        Set(ByVal vNewValue As String)
            mvarPaidInd = vNewValue
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal vNewValue As Short)
            mvarAuthorised = vNewValue
        End Set
    End Property

    Public Property PrintOpr() As Integer
        Get
            PrintOpr = mvarPrintOpr
        End Get
        Set(ByVal vNewValue As Integer)
            mvarPrintOpr = vNewValue
        End Set
    End Property
    Public Property PrintNode() As Short
        Get
            PrintNode = mvarPrintNode
        End Get
        Set(ByVal vNewValue As Short)
            mvarPrintNode = vNewValue
        End Set
    End Property
    Public Property PrintDate() As Object
        Get
            PrintDate = mvarPrintDate
        End Get
        Set(ByVal vNewValue As Object)
            mvarPrintDate = vNewValue
        End Set
    End Property
    Public Property Particulars() As String ' add for cheque book printing 15/05/2010
        Get
            Particulars = mVarParticulars
        End Get
        Set(ByVal vNewValue As String)
            mVarParticulars = vNewValue
        End Set
    End Property
    Public Property ChequeType() As Integer
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal vNewValue As Integer)
            mvarChequeType = vNewValue
        End Set
    End Property
    Public Property ChequeValidity() As Integer
        Get
            ChequeValidity = mvarChequeValidity
        End Get
        Set(ByVal vNewValue As Integer)
            mvarChequeValidity = vNewValue
        End Set
    End Property

    ''' <summary>
    ''' Default property, so book(n) returns the state of cheque n. Example: ChequeNumber 100101,
    ''' PaidInd "0010000000", n 100103 gives position 3, digit "1", and the enum value 1. The
    ''' Authorised test runs first, so an unauthorised book reports NotAuthorised even for numbers
    ''' outside the book.
    ''' </summary>
    Default Public ReadOnly Property Status(ByVal ChqNumber As Integer) As CBS.Enums.EnumClass.ChequeBookStatusEnum
        Get
            Dim lngPosn As Integer

            If Authorised = 0 Then
                Status = CBS.Enums.EnumClass.ChequeBookStatusEnum.NotAuthorised
                Exit Property
            Else
                lngPosn = ChqNumber - ChequeNumber + 1
                ' A number before the book's first cheque gives a position of 0 or less, and one
                ' past its end exceeds Len(PaidInd). Both cases return ReadOnly.
                If lngPosn > 0 And lngPosn <= Len(PaidInd) Then
                    ' Val of a single non-digit character gives 0.
                    Status = CType(Val(Mid(PaidInd, lngPosn, 1)), CBS.Enums.EnumClass.ChequeBookStatusEnum)
                    Exit Property
                Else
                    'Out of bounds
                    Status = CBS.Enums.EnumClass.ChequeBookStatusEnum.ReadOnly
                    Exit Property
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Empty until IsValidAccount finds the account. IsValid clears it before each run.
    ''' </summary>
    Public ReadOnly Property AccountName() As String
        Get
            AccountName = mvarAccountNm
        End Get
    End Property

    Public ReadOnly Property FewUsedPagesFound() As Boolean
        Get
            FewUsedPagesFound = mvarFewUsedPgFound
        End Get
    End Property

    ''' <summary>
    ''' Requires rsMain to have at least one row; GetRecord and GetRecordForTransaction check
    ''' Rows.Count before calling. Null numbers become 0, null text becomes "", and the two dates
    ''' keep DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        'Modifies all the property values with the data from Recordset
        Try

            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                ChequeAlpha = IIf(IsDBNull(.Rows(0)("ChequeAlpha")), "", .Rows(0)("ChequeAlpha"))
                ChequeNumber = IIf(IsDBNull(.Rows(0)("ChequeNumber")), 0, .Rows(0)("ChequeNumber"))
                Pages = IIf(IsDBNull(.Rows(0)("Pages")), 0, .Rows(0)("Pages"))
                UsedPages = IIf(IsDBNull(.Rows(0)("UsedPages")), 0, .Rows(0)("UsedPages"))
                IssuedDate = IIf(IsDBNull(.Rows(0)("IssuedDate")), DBNull.Value, .Rows(0)("IssuedDate"))
                IssuedOperator = IIf(IsDBNull(.Rows(0)("IssuedOperator")), 0, .Rows(0)("IssuedOperator"))
                IssuedSupervisor = IIf(IsDBNull(.Rows(0)("IssuedSupervisor")), 0, .Rows(0)("IssuedSupervisor"))
                Indicator = IIf(IsDBNull(.Rows(0)("Indicator")), 0, .Rows(0)("Indicator"))
                RefDate = IIf(IsDBNull(.Rows(0)("RefDate")), DBNull.Value, .Rows(0)("RefDate"))
                RefOperator = IIf(IsDBNull(.Rows(0)("RefOperator")), 0, .Rows(0)("RefOperator"))
                RefSupervisor = IIf(IsDBNull(.Rows(0)("RefSupervisor")), 0, .Rows(0)("RefSupervisor"))
                PaidInd = IIf(IsDBNull(.Rows(0)("PaidInd")), 0, .Rows(0)("PaidInd"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))

                PrintStatus = IIf(IsDBNull(.Rows(0)("PrintStatus")), 0, .Rows(0)("PrintStatus")) 'Added for check printing 20/04/2009
                PrintOpr = IIf(IsDBNull(.Rows(0)("PrintOpr")), 0, .Rows(0)("PrintOpr")) 'Added for check printing 20/04/2009
                PrintNode = IIf(IsDBNull(.Rows(0)("PrintNode")), 0, .Rows(0)("PrintNode")) 'Added for check printing 20/04/2009
                ' Copied as is, so a null column stays DBNull.Value. FillRs writes that back
                ' unchanged because DBNull is not Nothing.
                PrintDate = .Rows(0)("PrintDate") 'Added for check printing 20/04/2009

                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")), "", .Rows(0)("Particulars"))
                ChequeType = IIf(IsDBNull(.Rows(0)("ChequeType")), 0, .Rows(0)("ChequeType"))
                ChequeValidity = IIf(IsDBNull(.Rows(0)("ChequeValidity")), 0, .Rows(0)("ChequeValidity"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties on row 0. Zero numbers and empty strings become DBNull, so 0 can
    ''' never be stored in those columns. Indicator and Authorised are written as numbers because
    ''' both IIf branches give the same value, and PrintStatus is copied directly.
    ''' </summary>
    Private Sub FillRs()
        'moified the RecordSet with the Property values
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("ChequeAlpha") = IIf(ChequeAlpha = "", DBNull.Value, ChequeAlpha)
                .Rows(0)("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
                .Rows(0)("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
                .Rows(0)("UsedPages") = IIf(UsedPages = 0, DBNull.Value, UsedPages)
                ' A date becomes null only when it is Nothing; a DBNull loaded earlier passes
                ' straight through.
                .Rows(0)("IssuedDate") = IIf(IsNothing(IssuedDate), DBNull.Value, IssuedDate)
                .Rows(0)("IssuedOperator") = IIf(IssuedOperator = 0, DBNull.Value, IssuedOperator)
                .Rows(0)("IssuedSupervisor") = IIf(IssuedSupervisor = 0, DBNull.Value, IssuedSupervisor)
                .Rows(0)("Indicator") = IIf(Indicator = 0, 0, Indicator)
                .Rows(0)("RefDate") = IIf(IsNothing(RefDate), DBNull.Value, RefDate)
                .Rows(0)("RefOperator") = IIf(RefOperator = 0, DBNull.Value, RefOperator)
                .Rows(0)("RefSupervisor") = IIf(RefSupervisor = 0, DBNull.Value, RefSupervisor)
                .Rows(0)("PaidInd") = IIf(PaidInd = "", DBNull.Value, PaidInd)
                .Rows(0)("Authorised") = IIf(Authorised = 0, 0, Authorised)

                .Rows(0)("PrintStatus") = PrintStatus        'Field added for check printing 20/04/2009
                .Rows(0)("PrintOpr") = IIf(PrintOpr = 0, DBNull.Value, PrintOpr)         'Field added for check printing 20/04/2009
                .Rows(0)("PrintNode") = IIf(PrintNode = 0, DBNull.Value, PrintNode)      'Field added for check printing 20/04/2009
                .Rows(0)("PrintDate") = IIf(IsNothing(PrintDate), DBNull.Value, PrintDate)      'Field added for check printing 20/04/2009

                .Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
                .Rows(0)("ChequeType") = IIf(ChequeType = 0, DBNull.Value, ChequeType)
                .Rows(0)("ChequeValidity") = IIf(ChequeValidity = 0, DBNull.Value, ChequeValidity)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' ChequeNumber is passed to the data layer as a string. When at least one row comes back, the
    ''' properties are refreshed and True is returned. When no row comes back, the result is False,
    ''' rsMain becomes the empty table and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal BranchCode As Integer, ByVal Acno As Double, ByVal ChequeAlpha As String, ByVal ChequeNumber As String, ByVal PagesID As Short) As Boolean
        'It returns Boollean   
        'If matching record is found then FillProperties()
        Dim db As CBSData.dChequeBook
        Try
            db = New CBSData.dChequeBook
            rsMain = db.GetRecord(BranchCode, Acno, ChequeAlpha, ChequeNumber, PagesID, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the book for a cheque number and series. IsValidChequeNumber then reads that leaf
    ''' through Status. The ByRef parameters are passed on to the data layer; IsValid wraps its
    ''' arguments in parentheses so only copies are passed.
    ''' </summary>
    Public Function GetRecordForTransaction(ByRef BranchID As Integer, ByRef AcnoID As Double, ByRef ChequeID As Integer, ByVal pChequeAlpha As String) As Boolean
        'It returns Boollean   
        'If matching record is found then FillProperties()
        Dim db As CBSData.dChequeBook
        Try
            db = New CBSData.dChequeBook
            rsMain = db.GetRecordForTransaction(BranchID, AcnoID, ChequeID, pChequeAlpha)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordForTransaction = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForTransaction", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Insert builds a new row with an all-zero PaidInd and saves it. Update copies the properties
    ''' onto the loaded row, then either runs the deletion stage that matches Indicator and the
    ''' Pass/Reject flags, or, for a Pass on an issued book, sets Authorised. The result comes from
    ''' the data layer, or is False when the branch has no working date.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As CBS.Enums.EnumClass.DataUpdateEnum) As Boolean


        'If Update = True then it saves the RecordSet to DB.
        'If update = False then it cancels the changes in the RecordSet
        Dim Result As Boolean
        Dim objChequeBookStockTrnBr As bChequeBookStockTrnBr
        Dim objChequeBookStockTrnHO As bChequeBookStockTrnHO
        Dim objChqHistory As bChequeBookDeleteHistory
        Dim objcustChqTrn As bCustomerInwardChqTrn
        Dim db As CBSData.dChequeBook
        Dim rsR As DataRow
        Dim dtWorkingDate As Object

        Try
            ErrorStr = ""
            db = New CBSData.dChequeBook

            ' An Update depends on a record loaded earlier by GetRecord or
            ' GetRecordForTransaction, because FillRs writes into Rows(0). An Insert always starts
            ' from a new table.
            If rsMain Is Nothing Or UpdateMode = CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
            End If
            ' The working date later becomes TrnDate in the delete history. A DBNull date stops
            ' every save: ErrorStr is set from the resource message and the result is False.
            dtWorkingDate = FetchWorkingDate(BranchCode)
            If IsDBNull(dtWorkingDate) Then
                ErrorStr = "WorkingDate not set in the branch"
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0221")
                Result = False
            Else

                If UpdateMode = CBS.Enums.EnumClass.DataUpdateEnum.Insert Then

                    ' Zero keys make rsMain the data layer's table, so NewRow gets its columns.
                    ' The Boolean result is not used.
                    GetRecord(0, 0, 0, 0, 0)
                    rsR = rsMain.NewRow()
                    rsMain.Rows.Add(rsR)

                    ' Pages copies of "0", one per leaf; for example, 25 pages give 25 zeros for
                    ' Status and MarkPaid to index. Zero pages give "", which FillRs stores as
                    ' null.
                    PaidInd = New String(CChar("0"), Pages)
                    FillRs()

                    Result = db.InsertUpdateRecord(rsMain)
                Else
                    FillRs()

                    If DeleteChqBook = True Then

                        'Newly Added to update the status in the branch and ho stock master table
                        objChequeBookStockTrnHO = New bChequeBookStockTrnHO
                        objChequeBookStockTrnBr = New bChequeBookStockTrnBr
                        objcustChqTrn = New bCustomerInwardChqTrn

                        ' First deletion stage: a book not yet at Indicator 9, saved without Pass
                        ' or Reject, becomes a pending request. It gets Authorised 0 and Indicator
                        ' 9, and both stock tables are marked with mode 1. Pass or Reject on such
                        ' a book adds nothing here.
                        If Indicator <> 9 Then

                            If blnPass = False And blnReject = False Then
                                rsMain.Rows(0)("Authorised") = 0
                                rsMain.Rows(0)("Indicator") = 9

                                objChequeBookStockTrnHO.MarkUnMarkChequeBookDelete(1, BranchCode, Acno, ChequeAlpha, ChequeNumber, Pages)
                                objChequeBookStockTrnBr.MarkUnMarkChequeBookDelete(1, BranchCode, Acno, ChequeAlpha, ChequeNumber, Pages)
                            End If
                        Else

                            If Indicator = 9 Then

                                ' Approval of a pending delete: leaves may be returned to stock,
                                ' the inward-cheque temporary records are removed, and a history
                                ' row is written. The row is then marked Deleted, so the save
                                ' below hands it to the data layer in that state.
                                If blnPass = True And blnReject = False Then
                                    objChqHistory = New bChequeBookDeleteHistory
                                    objChequeBookStockTrnHO.bUnMarkAc_CustNo = True
                                    objChequeBookStockTrnHO.bUnMark_Status = False

                                    ' Only for LoggedInBranch 9999. If the branch stock lookup
                                    ' with mode 2 finds nothing, the HO object's bUnMark_Status
                                    ' becomes True before the unmarking call.
                                    If LoggedInBranch = 9999 Then
                                        If objChequeBookStockTrnBr.GetRecordForDeletionMarking(2, mvarBranchCode, mvarAcno, mvarChequeAlpha, mvarChequeNumber, mvarPages) = False Then
                                            objChequeBookStockTrnHO.bUnMark_Status = True
                                        End If
                                    End If
                                    Dim lBankParam = New bBankParameters
                                    ' The HO and branch stock rows are unmarked with mode 2 only
                                    ' when this bank parameter returns True. Otherwise they stay
                                    ' as marked by the request.
                                    Dim lRes = lBankParam.ReverseDeletedChequeBookToStock
                                    lBankParam = Nothing

                                    If lRes = True Then
                                        objChequeBookStockTrnHO.MarkUnMarkChequeBookDelete(2, BranchCode, Acno, ChequeAlpha, ChequeNumber, Pages)
                                        objChequeBookStockTrnBr.bUnMarkAc_CustNo = True
                                        objChequeBookStockTrnBr.MarkUnMarkChequeBookDelete(2, BranchCode, Acno, ChequeAlpha, ChequeNumber, Pages)
                                    End If

                                    'Delete the Temporary record where inward cheque is validated for particular chequebook number, status field is updated with 5.

                                    objcustChqTrn.DeleteChequeBookAuthorised(mvarBranchCode, mvarAcno, mvarPages, mvarChequeAlpha, mvarChequeNumber)

                                    ' These values come from the fields that Pass reloaded from
                                    ' the stored record, plus the supervisor it restored.
                                    With objChqHistory
                                        .TrnDate = dtWorkingDate
                                        .BranchCode = mvarBranchCode
                                        .Acno = mvarAcno
                                        .StartNo = mvarChequeNumber
                                        .Pages = mvarPages
                                        .Series = mvarChequeAlpha
                                        .IssueDate = mvarIssuedDate
                                        .IssOpr = mvarIssuedOperator
                                        .IssSpr = mvarIssuedSupervisor
                                        .DelOpr = mvarRefOperator
                                        .DelSpr = mvarRefSupervisor
                                        .Status = 0
                                        .Authorised = 1

                                        Call .InsertUpdateRecord(CBS.Enums.EnumClass.DataUpdateEnum.Insert)

                                    End With
                                    ' Once the row is marked Deleted its values can no longer be
                                    ' read, so anything that needs them must run before this line.
                                    rsMain.Rows(0).Delete()
                                End If

                                ' Rejecting a pending delete restores Authorised 1 and Indicator 0
                                ' and unmarks both stock tables. The book returns to the state it
                                ' had before the request.
                                If blnReject = True And blnPass = False Then
                                    rsMain.Rows(0)("Authorised") = 1
                                    rsMain.Rows(0)("Indicator") = 0

                                    objChequeBookStockTrnHO.MarkUnMarkChequeBookDelete(2, BranchCode, Acno, ChequeAlpha, ChequeNumber, Pages)
                                    objChequeBookStockTrnBr.MarkUnMarkChequeBookDelete(2, BranchCode, Acno, ChequeAlpha, ChequeNumber, Pages)
                                End If
                            End If
                        End If
                        ' A single save covers all three deletion stages. Each stage changed only
                        ' rsMain, so without this call its Indicator and Authorised changes would
                        ' be lost.
                        Result = db.InsertUpdateRecord(rsMain)

                    Else

                        ' A Pass on an issued book authorises it. Reject and plain saves store the
                        ' edited properties only.
                        If blnPass = True And blnReject = False Then
                            rsMain.Rows(0)("Authorised") = 1
                        End If
                        Result = db.InsertUpdateRecord(rsMain)
                    End If

                End If

            End If
            ' Cleared so that a later direct save cannot repeat an approval or rejection.
            blnPass = False
            blnReject = False

            db = Nothing

            InsertUpdateRecord = Result

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account's books with UsedPages recomputed as the number of "1" digits in the
    ''' first Pages positions of PaidInd. Example: Pages 10 and "1101000020" give 3, because the "2"
    ''' is not counted. The local rsMain hides the field, so the loaded record is untouched.
    ''' </summary>
    Public Function GetList(ByRef BranchCode As Integer, ByRef AccountNo As Double) As DataTable
        ''Calculate used pages for each Issued Chequebook
        Dim i As Short
        Dim db As CBSData.dChequeBook
        Dim rsMain As DataTable
        Dim intChqAdded As Short
        Dim intPages As Short
        Dim strTemp As String
        Dim rsR As DataRow

        Try
            db = New CBSData.dChequeBook

            rsMain = db.GetList(BranchCode, AccountNo)
            For Each rsR In rsMain.Rows
                intChqAdded = 0
                intPages = IIf(IsDBNull(rsR("Pages")), 0, rsR("Pages"))
                If IsDBNull(rsR("PaidInd")) = False Then
                    strTemp = rsR("PaidInd")
                    If strTemp <> "" Then
                        ' Mid past the end of the string returns "", so a PaidInd shorter than
                        ' Pages simply counts fewer used leaves.
                        For i = 1 To intPages
                            If Mid(strTemp, i, 1) = "1" Then intChqAdded = intChqAdded + 1
                        Next i

                    End If
                End If
                ' The change is made in the returned table only and is not saved.
                rsR("UsedPages") = Val(CStr(intChqAdded))
            Next rsR

            GetList = rsMain

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Changes only the in-memory PaidInd. It reaches the database through a later FillRs and
    ''' InsertUpdateRecord. Example: ChequeNumber 200 and ChqNumber 207 give KeyPos 8. A number
    ''' outside the book returns False and leaves PaidInd unchanged.
    ''' </summary>
    Public Function MarkPaid(ByVal ChqNumber As Integer) As Boolean
        'The CBS.Enums.EnumClass.ChequeBookStatusEnum is stored in PaidInd column
        'Each position in this column represents the status of page having position as serial no.in chequebook.
        'Thus, if the CBS.Enums.EnumClass.ChequeBookStatusEnum is updated in the PaidInd then MarkPaid = True.
        Dim KeyPos As Short

        Try
            ' KeyPos is a Short. A difference outside the Short range raises an overflow, which is
            ' rethrown through LANVOVEXError.
            KeyPos = ChqNumber - ChequeNumber + 1
            If KeyPos > 0 And KeyPos <= Len(PaidInd) Then
                ' The Mid$ statement replaces one character in place and keeps the length. Trim
                ' removes the leading space that Str gives a positive number.
                Mid$(mvarPaidInd, KeyPos, 1) = Trim(Str(CBS.Enums.EnumClass.ChequeBookStatusEnum.Paid))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPaid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Each failing check appends its message, so the caller sees every problem at once. The
    ''' exception is Acno 0, which stops at once.
    ''' </summary>
    Public Function IsValid() As Boolean
        'It returns true if the chequebook is valid.
        'Also, it stores the reason of invalidity in the ErrorStr property.
        Dim i As Short
        Dim lngNextChqNumber As Integer
        Dim objChequeBook As bChequeBook
        Try

            IsValid = True
            ErrorStr = ""
            mvarAccountNm = ""
            If Acno = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0222") & "|"
                Exit Function
            End If

            ' IsValidAccount appends its own messages and fills AccountName.
            If IsValidAccount() = False Then
                IsValid = False
            End If


            If Pages = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0223") & "|"
            End If

            If Trim(ChequeAlpha) = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0224") & "|"
            End If


            If ChequeNumber = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0225") & "|"
            End If

            ' The number of books is not required when deleting.
            If TotalIssueBooks = 0 And DeleteChqBook = False Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0226") & "|"
            End If

            ' A delete request goes to IsValidDeleteChqBook only when every earlier check passed,
            ' and in that case the duplicate scan below is skipped.
            If DeleteChqBook = True Then
                If IsValid = True Then
                    IsValid = IsValidDeleteChqBook()
                    Exit Function
                End If
            End If

            objChequeBook = New bChequeBook
            ' The requested books are assumed to be consecutive blocks of Pages leaves, and each
            ' block's first number is probed. Example: ChequeNumber 500, Pages 25, TotalIssueBooks
            ' 3 probe 500, 525 and 550. A hit appends three messages: the number, the existing
            ' book's pages and its series.
            If TotalIssueBooks > 0 And Acno > 0 And ChequeNumber > 0 And ChequeAlpha <> "" And Pages > 0 Then
                'Check for duplicate cheque number
                lngNextChqNumber = ChequeNumber
                For i = 1 To TotalIssueBooks
                    lngNextChqNumber = ChequeNumber + (i - 1) * Pages
                    ' A separate instance does the lookup, so this object's properties are not
                    ' overwritten. The arguments in parentheses go to the ByRef parameters as
                    ' copies.
                    If objChequeBook.GetRecordForTransaction((BranchCode), (Acno), lngNextChqNumber, ChequeAlpha) Then
                        IsValid = False
                        ErrorStr = ErrorStr & (String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0227"), lngNextChqNumber)) & "|"
                        ErrorStr = ErrorStr & (String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0228"), objChequeBook.Pages)) & "|"
                        ErrorStr = ErrorStr & (String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0229"), objChequeBook.ChequeAlpha)) & "|"
                    End If
                Next i
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objChequeBook = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reloads the stored book using a branch taken from the first four characters of the account
    ''' number; for example, Acno 12340010000123 gives 1234. A book that is not found passes. A book
    ''' at Indicator 9 or with Authorised 0 fails at once. A "2" leaf digit fails; other non-zero
    ''' digits pass but leave FewUsedPagesFound True.
    ''' </summary>
    Public Function IsValidDeleteChqBook() As Boolean
        Dim i As Short
        Dim objChequeBook As bChequeBook

        IsValidDeleteChqBook = True
        ' Reset on each call so that a flag from an earlier call does not carry over.
        mvarFewUsedPgFound = False

        Try
            objChequeBook = New bChequeBook
            If objChequeBook.GetRecord(Val(Mid$(CStr(Acno), 1, 4)), Acno, ChequeAlpha, CStr(ChequeNumber), Pages) Then
                If objChequeBook.Indicator = 9 Then
                    IsValidDeleteChqBook = False
                    ErrorStr = ErrorStr & (String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0230"), ChequeNumber)) & "|"
                    Exit Function
                End If

                If objChequeBook.Authorised = 0 Then

                    IsValidDeleteChqBook = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0231") & "|"
                    Exit Function
                End If

                For i = 1 To objChequeBook.Pages
                    If Val(Mid(objChequeBook.PaidInd, i, 1)) <> 0 Then
                        mvarFewUsedPgFound = True
                        ' The loop stops at the first "2". Non-zero digits before it have already
                        ' set the flag.
                        If Val(Mid(objChequeBook.PaidInd, i, 1)) = 2 Then
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0232") & "|" '"Few pages has been marked for stop payment. Operation failed"
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0233") & "|" '"Operation failed"
                            IsValidDeleteChqBook = False
                            Exit For
                        End If
                    End If
                Next i
                If mvarFewUsedPgFound = True Then Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidDeleteChqBook", gModuleName)
        Finally
            objChequeBook = Nothing
        End Try
    End Function
    ''' <summary>
    ''' GetRecord reloads the record-backed properties, so the caller's supervisor values are saved
    ''' first and restored afterwards; IssuedSupervisor is kept only when not deleting. The caller's
    ''' Acno, ChequeAlpha, ChequeNumber and Pages are the lookup keys. RefDate becomes the working
    ''' date. The result is False when the book is missing or the save returns False.
    ''' </summary>
    Public Function Pass(ByVal BranchID As Integer) As Boolean
        'Assume that Change is changing it pass it back
        blnPass = False
        blnReject = False

        Dim lngSupervisor, lngIssuedSupervisor As Integer

        Try
            Pass = False
            lngSupervisor = RefSupervisor
            If DeleteChqBook = False Then
                lngIssuedSupervisor = IssuedSupervisor
            End If
            If GetRecord(BranchID, Acno, ChequeAlpha, CStr(ChequeNumber), Pages) = True Then
                blnPass = True
                RefSupervisor = lngSupervisor
                If DeleteChqBook = False Then

                    IssuedSupervisor = lngIssuedSupervisor
                End If
                ' Returns DBNull when no working date is set; InsertUpdateRecord then refuses to
                ' save.
                RefDate = FetchWorkingDate(BranchID)

                If InsertUpdateRecord(CBS.Enums.EnumClass.DataUpdateEnum.Update) = True Then
                    Pass = True
                End If
            End If
            blnPass = False
            blnReject = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reloads the record as Pass does, then copies the caller's IssuedSupervisor into both
    ''' supervisor fields. With blnReject set, InsertUpdateRecord reverts a pending delete; for an
    ''' issued book it saves only the supervisor fields. RefDate keeps the stored value.
    ''' </summary>
    Public Function Reject(ByVal BranchID As Integer) As Boolean
        Dim lngSupervisor As Integer

        Try
            blnPass = False
            blnReject = False
            Reject = False
            'Assume that IssuedSupervisor is copied to RefSupervisor by UI
            'It passes back the IssuedSupervisor
            lngSupervisor = IssuedSupervisor

            If GetRecord(BranchID, Acno, ChequeAlpha, CStr(ChequeNumber), Pages) = True Then
                blnReject = True

                RefSupervisor = lngSupervisor
                'Refsupervisor is same as issuedsupervisor
                IssuedSupervisor = lngSupervisor
                If InsertUpdateRecord(CBS.Enums.EnumClass.DataUpdateEnum.Update) = True Then
                    Reject = True

                End If
            End If
            blnPass = False
            blnReject = False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the account through bAccounts and appends one message per failing rule. An account
    ''' number of 0 or less fails without a message. AccountName is set whenever the account is
    ''' found, even when a later rule fails.
    ''' </summary>
    Public Function IsValidAccount() As Boolean
        'Summary: It returns true if the account is valid for chequebook. It stores the reason of invalidity in ErrorStr. It also stores the name of account holder in AccountName Property

        Dim objAccount As bAccounts
        Dim dblTemp As Double

        IsValidAccount = True
        mvarAccountNm = ""
        'Check for valid account number
        Try
            objAccount = New bAccounts

            With objAccount
                If Acno > 0 Then
                    If .GetRecord(Acno, Nothing, 0, 0, True, True) Then
                        mvarAccountNm = Trim(.Name)


                        dblTemp = Val(CStr(.Status))

                        If dblTemp = 9 Then  'Closed Account
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0004") & "|"
                        ElseIf dblTemp = 2 Then  'Transfer out   Account
                            ' Status 2 is accepted when deleting and rejected when issuing.
                            If DeleteChqBook = False Then
                                IsValidAccount = False
                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0005") & "|"
                            End If

                        ElseIf dblTemp = 8 Then  'Negative Balance Account
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0234") & "|"
                        End If

                        If .Authorised <> 0 Then   'Pending Account
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0235") & "|"
                        End If
                        ' Characters 5 to 7 of the account number text are read as a number; for
                        ' example, 12340010000123 gives "001", which is 1. Values 1 and 2 fail
                        ' unless BranchCode is 9999.
                        If (Val(Mid$(CStr(Acno), 5, 3)) = 1 Or Val(Mid$(CStr(Acno), 5, 3)) = 2) And mvarBranchCode <> 9999 Then   'Either loan or int-act in newly opened branches
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0236") & "|"
                        End If

                        ' The book's BranchCode must equal the branch that gBranchCode derives
                        ' from the account number, unless it is 9999.
                        If mvarBranchCode <> 9999 And mvarBranchCode <> gBranchCode(mvarAcno) Then   'Different branch and account
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0237") & "|"
                        End If
                        If .BaseType = 5 Then  'Gl Head
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0238") & "|"
                        End If

                        If .BaseType = 6 Then  'BankMaster
                            IsValidAccount = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0239") & "|"
                        End If


                    Else
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0240") & "|"
                    End If 'Record not found
                Else
                    IsValidAccount = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", gModuleName)
        Finally
            objAccount = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Does nothing and always returns True.
    ''' </summary>
    Public Function SaveAll() As Boolean
        SaveAll = True
    End Function

    ''' <summary>
    ''' Passes the account number straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetAlphaSeriesList(ByVal dblAcNo As Double) As DataTable

        Dim db As CBSData.dChequeBook
        Try
            db = New CBSData.dChequeBook

            Return db.GetAlphaSeriesList(dblAcNo)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlphaSeriesList", gModuleName)
        Finally
            db = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Passes the account number straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetValidChequeBookList(ByVal dblAcNo As Double) As DataTable
        Dim db As CBSData.dChequeBook

        Try
            db = New CBSData.dChequeBook

            GetValidChequeBookList = db.GetValidChequeBookList(dblAcNo)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidChequeBookList", gModuleName)
        Finally
            db = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Finds the accounts whose books could hold the cheque number. With blnValidList False or
    ''' exactly one match, the raw list is returned. Otherwise each row is checked with
    ''' IsValidChequeNumber on this instance, which replaces rsMain and the loaded properties row by
    ''' row. Rows that fail are dropped, and each failure adds an "account-messages|" entry to
    ''' strError.
    ''' </summary>
    Public Function GetListOfAcnoByChqno(ByVal lngChequeNo As Integer, ByVal pBaseType As String, ByVal pBranchId As Integer, Optional ByVal blnValidList As Boolean = False, Optional ByRef strError As String = "", Optional pShortAcno As Integer = 0, Optional isFromClgCycle As Boolean = False) As DataTable
        Dim db As CBSData.dChequeBook
        Dim rsLisToIssue As DataTable
        Dim rsLisToIssueCheck As New DataTable
        Dim i As Integer
        Dim blnIsValidChequeNo As Boolean
        Dim errorCount As Integer
        Dim rsReturnLisToIssue As DataTable
        Try
            db = New CBSData.dChequeBook

            rsLisToIssue = db.GetListOfAcnoByChqno(lngChequeNo, pBaseType, pBranchId, pShortAcno)
            ' The copy lets rows be deleted while the loop still reads values from the original.
            ' Delete only marks a row, so indexes stay aligned until AcceptChanges.
            rsLisToIssueCheck = rsLisToIssue.Copy()
            If blnValidList = False Or rsLisToIssue.Rows.Count() = 1 Then
                rsReturnLisToIssue = rsLisToIssue
            Else
                For i = 0 To rsLisToIssueCheck.Rows().Count() - 1
                    ' Cleared for each row so that each strError entry carries only that account's
                    ' messages.
                    ErrorStr = ""
                    blnIsValidChequeNo = IsValidChequeNumber(rsLisToIssue.Rows(i)("Acno"), CInt(lngChequeNo), pBranchId, rsLisToIssue.Rows(i)("ChequeAlpha").ToString, isFromClgCycle)
                    If blnIsValidChequeNo = False Then
                        errorCount += 1
                        strError &= rsLisToIssue.Rows(i)("Acno") & "-" & ErrorStr & "|"
                        rsLisToIssueCheck.Rows(i).Delete()
                    Else

                        If rsLisToIssueCheck.Rows(i).IsNull("Status") = False Then

                            ' A valid but closed account stays in the list with "(Closed) " before
                            ' its name and an entry in strError.
                            If rsLisToIssueCheck.Rows(i)("Status") = CBS.Enums.EnumClass.AccountStatusEnum.AccountClosed Then
                                rsLisToIssueCheck.Rows(i)("Name") = "(Closed) " & rsLisToIssueCheck.Rows(i)("Name")
                                strError &= rsLisToIssueCheck.Rows(i)("Acno") & "-Closed|"
                            End If
                        End If
                    End If
                Next i
                ' When every row fails, the unfiltered list is returned so the caller still has
                ' candidates; strError then holds a reason for each.
                If errorCount = rsLisToIssue.Rows.Count() Then
                    rsReturnLisToIssue = rsLisToIssue
                Else
                    ' AcceptChanges removes the rows marked Deleted before the view is built.
                    rsLisToIssueCheck.AcceptChanges()
                    rsReturnLisToIssue = rsLisToIssueCheck
                End If
            End If
            ' ToTable with True keeps distinct Acno, Name, Status combinations, so an account with
            ' several matching books appears once.
            Return rsReturnLisToIssue.DefaultView.ToTable(True, "Acno", "Name", "Status")


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAcnoByChqno", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fetches the matching books and marks as Deleted any row with "1" or "2" in the first
    ''' intPages positions of PaidInd. soutReason gets the message of the last row removed, and the
    ''' "2" message wins when a row has both. The rows marked Deleted remain in the returned table,
    ''' because AcceptChanges is not called.
    ''' </summary>
    Public Function GetListToDeleteChequeBook(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal lgStChqNo As Integer, ByVal intPages As Short, ByRef soutReason As String) As DataTable
        Dim db As CBSData.dChequeBook
        Dim rsLisToDeleteChqBk As DataTable
        Dim strReason As String = ""
        Dim rsR As DataRow
        Dim i As Short
        Dim blnUsed, blnStopPay As Boolean

        Try
            db = New CBSData.dChequeBook
            rsLisToDeleteChqBk = db.GetListToDeleteChequeBook(dblAcNo, lgBranchId, lgStChqNo, intPages)
            blnUsed = False
            blnStopPay = False

            For Each rsR In rsLisToDeleteChqBk.Rows
                blnUsed = False
                blnStopPay = False
                ' Rows with a null PaidInd are kept as they are.
                If Not IsDBNull(rsR("PaidInd")) Then
                    For i = 1 To intPages
                        If Mid(CStr(rsR("PaidInd")), i, 1) = "1" Then
                            blnUsed = True
                        ElseIf Mid(CStr(rsR("PaidInd")), i, 1) = "2" Then
                            blnStopPay = True
                        End If
                    Next i
                    If blnUsed = True Then
                        strReason = GetBusinessMessage(BusinessResource.CommonResource, "Msg0241") & "|"
                    End If
                    If blnStopPay = True Then
                        strReason = GetBusinessMessage(BusinessResource.CommonResource, "Msg0242") & "|"
                    End If
                    If blnUsed = True Or blnStopPay = True Then
                        rsR.Delete()
                        soutReason = strReason
                    End If
                End If
            Next rsR
            Return rsLisToDeleteChqBk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToDeleteChequeBook", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Works on a freshly loaded table, not on this instance. It finds the book holding pChequeNo
    ''' in the account's branch, replaces that leaf's digit according to pInd (1 StopPayment, 2
    ''' Paid, 3 Reserved, 4 Valid) and saves. Any other pInd saves the string unchanged. The result
    ''' is False when no book is found.
    ''' </summary>
    Public Function ChequeStatusMarking(ByVal pInd As Int16, ByVal pAcNo As Double, ByVal pChequeNo As Integer, ByVal pChequeAlpha As String) As Boolean
        '1- for Stop Payment Mark

        Dim db As CBSData.dChequeBook
        Dim intNum As Integer
        Dim strPaid As String
        Dim rsBook As DataTable

        Try
            db = New CBSData.dChequeBook
            rsBook = db.GetRecordForTransaction(gBranchCode(pAcNo), pAcNo, pChequeNo, pChequeAlpha)
            If rsBook.Rows.Count <> 0 Then
                strPaid = rsBook.Rows(0)("PaidInd")
                ' Leaf position inside the book; for example, a first number of 300 and cheque 304
                ' give position 5.
                intNum = pChequeNo - rsBook.Rows(0)("ChequeNumber") + 1
                If pInd = 1 Then
                    Mid$(strPaid, intNum, 1) = CStr(CBS.Enums.EnumClass.ChequeBookStatusEnum.StopPayment)
                ElseIf pInd = 2 Then
                    Mid$(strPaid, intNum, 1) = CStr(CBS.Enums.EnumClass.ChequeBookStatusEnum.Paid)
                ElseIf pInd = 3 Then
                    Mid$(strPaid, intNum, 1) = CStr(CBS.Enums.EnumClass.ChequeBookStatusEnum.Reserved)
                ElseIf pInd = 4 Then
                    Mid$(strPaid, intNum, 1) = CStr(CBS.Enums.EnumClass.ChequeBookStatusEnum.Valid)
                End If
                rsBook.Rows(0)("PaidInd") = strPaid
                ' The result comes from the data layer's save of the changed row.
                ChequeStatusMarking = db.InsertUpdateRecord(rsBook)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChequeStatusMarking", gModuleName)
        Finally
            rsBook = Nothing
            db = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Passes the cheque number and branch straight to the data layer.
    ''' </summary>
    Public Function GetListOfAllAccountNoByChqno(ByVal lngChequeNo As Integer, ByVal lngBranchId As Integer) As DataTable
        Dim db As CBSData.dChequeBook
        Dim rsLisToIssue As DataTable

        Try
            db = New CBSData.dChequeBook
            rsLisToIssue = db.GetListOfAllAccountNoByChqno(lngChequeNo, lngBranchId)
            Return rsLisToIssue


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAllAccountNoByChqno", gModuleName)
        Finally
            db = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the filters straight to the data layer and returns its table.
    ''' </summary>
    Public Function GetListForChequeBookPrinting(ByVal lngBranchcode As Integer, ByVal dblAcNo As Double, ByVal intChqBookPrintStatus As CBS.Enums.EnumClass.ChqBookPrintStatus) As DataTable
        Dim db As CBSData.dChequeBook
        Dim rsLisToIssue As DataTable

        Try
            db = New CBSData.dChequeBook
            rsLisToIssue = db.GetListForChequeBookPrinting(lngBranchcode, dblAcNo, intChqBookPrintStatus)

            Return rsLisToIssue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChequeBookPrinting", gModuleName)
        Finally
            db = Nothing
        End Try


    End Function
    ''' <summary>
    ''' PrintStatus counts prints: null or 0 becomes 1, and 1 becomes 2. The print operator, node
    ''' and date are overwritten. The result reflects only the main save. When the book is not
    ''' found, nothing is written and the result is False.
    ''' </summary>
    Public Function UpdateChequeBookPrintStatus(ByVal lngBranchcode As Integer, ByVal dblAcNo As Double, ByVal strChequeAlpha As String, _
                           ByVal lngChequeNumber As Integer, _
                           ByVal intPages As Short, _
                           ByVal pPrintOpr As Integer, ByVal pPrintNode As Integer, ByVal pPrintDate As Object) As Boolean
        Dim db As CBSData.dChequeBook
        Dim rsLisToIssue As DataTable

        Try
            db = New CBSData.dChequeBook
            rsLisToIssue = db.GetRecord(lngBranchcode, dblAcNo, strChequeAlpha, CStr(lngChequeNumber), intPages, "")
            If rsLisToIssue.Rows.Count <> 0 Then
                rsLisToIssue.Rows(0)("PrintStatus") = IIf(IsDBNull(rsLisToIssue.Rows(0)("PrintStatus")), 0, rsLisToIssue.Rows(0)("PrintStatus")) + 1
                rsLisToIssue.Rows(0)("PrintOpr") = pPrintOpr
                rsLisToIssue.Rows(0)("PrintNode") = pPrintNode
                rsLisToIssue.Rows(0)("PrintDate") = pPrintDate
                UpdateChequeBookPrintStatus = db.InsertUpdateRecord(rsLisToIssue)
                Try
                    ' Any error from the reprint log insert is swallowed, so it never fails the
                    ' call or undoes the main save.
                    db.InsertIntoChequeBookRePrint(lngBranchcode, dblAcNo, lngChequeNumber, strChequeAlpha, intPages, pPrintOpr, pPrintNode)

                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateChequeBookPrintStatus", gModuleName)
        Finally
            db = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Passes the account and cheque type straight to the data layer; the cheque type defaults to
    ''' 0.
    ''' </summary>
    Public Function UpdateMinBalanceInAcMst(ByVal pAcno As Double, Optional ByVal mChqtype As Short = 0) As Boolean

        Dim db As CBSData.dChequeBook
        Try
            db = New CBSData.dChequeBook
            Return db.UpdateMinBalanceInAcMst(pAcno, mChqtype)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateMinBalanceInAcMst", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Loads the book into this instance, then fails for: not found, a ClosedAcResidue indicator,
    ''' NotAuthorised, or StopPayment. Paid fails unless isFromClgCycle is True; in that case it
    ''' passes, but its message is still appended. Any other status passes without a message.
    ''' </summary>
    Public Function IsValidChequeNumber(ByVal pAcNo As Double, ByVal pChequeNumber As Integer, ByVal pBranchCode As Integer, ByVal pChequeAlpha As String, ByVal isFromClgCycle As Boolean) As Boolean
        Dim intchqnostatus As CBS.Enums.EnumClass.ChequeBookStatusEnum
        Dim objchequeBook As bChequeBook
        Try
            IsValidChequeNumber = True
            If GetRecordForTransaction(pBranchCode, pAcNo, pChequeNumber, pChequeAlpha) = False Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0148") & "|" '"Cheque Number not Found |"
                IsValidChequeNumber = False
            Else
                If Me.Indicator = CBS.Enums.EnumClass.ChequeBookStatusEnum.ClosedAcResidue Then
                    ' objchequeBook is Me, so both lines add to the same ErrorStr and both
                    ' messages remain.
                    objchequeBook = Me
                    objchequeBook.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0149") & "|"
                    objchequeBook.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0150") & "|"
                    IsValidChequeNumber = False
                    Exit Function
                End If
                ' Status uses the record just loaded, so an out-of-range number yields ReadOnly
                ' and passes.
                intchqnostatus = Me.Status(pChequeNumber)
                Select Case intchqnostatus
                    Case CBS.Enums.EnumClass.ChequeBookStatusEnum.NotAuthorised
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0151") & "|" '"Chequebook not Authorised |"
                        IsValidChequeNumber = False
                    Case CBS.Enums.EnumClass.ChequeBookStatusEnum.StopPayment
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0152") & "|" '"Cheque marked for stop payment |"
                        IsValidChequeNumber = False
                    Case CBS.Enums.EnumClass.ChequeBookStatusEnum.Paid
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.AccountResource, "Msg0153") & "|" '"Cheque already paid |"
                        If isFromClgCycle Then
                            IsValidChequeNumber = True
                        Else
                            IsValidChequeNumber = False
                        End If
                End Select

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidChequeNumber", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Only checks whether the data layer returns any row for the branch, account and cheque; the
    ''' table is then discarded.
    ''' </summary>
    Public Function GetRecordForStopPayTrn(ByRef lngBranchCode As Integer, ByRef dblAcNo As Double, ByRef pChequeNumber As Integer, Optional ByRef sQuery As String = "") As Boolean
        'Returns a Disconnected recordset based on the given SQL Query
        Dim db As CBSData.dChequeBook
        Dim rsMain As DataTable

        Try
            db = New CBSData.dChequeBook
            rsMain = db.GetRecordForStopPayTrn(lngBranchCode, dblAcNo, pChequeNumber, "")
            If rsMain.Rows.Count <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForChequeBookPrinting", gModuleName)
        Finally
            db = Nothing
            rsMain = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Releases rsMain through the private overload and tells the runtime that no finaliser needs
    ''' to run.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes repeat calls do nothing.
        If Not Me.disposed Then
            Me.disposed = True

            'release the managed resources here

            If rsMain IsNot Nothing Then
                If (rsMain.Rows.Count <> 0) Then
                    ' Rows are cleared before the table is disposed, and the field is set to
                    ' Nothing afterwards.
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub
End Class
