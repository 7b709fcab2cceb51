' Keeps one head-office inward cheque book entry, held in the properties and in row 0 of rsMain: a
' series, start number, page size and number of books for a branch. GetRecord loads a row through
' the dHOInwardChqTrn data class, and FillProperties copies it into the properties.
' InsertUpdateRecord copies them back with FillRs and saves; on insert it also grows the branch's
' bChequeBookSummary page count by the number of books. PassReject either deletes the entry and
' takes those books off the summary, or issues one bChequeBookStockTrnHO record per book and marks
' the entry authorised. IsValid runs the general checks first and the already-issued check only if
' those pass, collecting messages in ErrorStr.
Imports Solroza.Banking.CBS.Enums

Public Class bHoInwardChqTrn
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bHoInwardChqTrn"

    ''' <summary>
    ''' Page sizes that have their own count in bChequeBookSummary. InsertUpdateRecord adds books to
    ''' a count only when Pages equals one of these five.
    ''' </summary>
    Private Const CSTPAGE10 As Short = 10
    Private Const CSTPAGE20 As Short = 20
    Private Const CSTPAGE25 As Short = 25
    Private Const CSTPAGE50 As Short = 50
    Private Const CSTPAGE100 As Short = 100

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarPages As Short
    Private mvarSeries As String
    Private mvarStartNo As Integer
    Private mvarNoofBooks As Integer
    Private mvarEntryDate As Object
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthoDate As Object
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarLastIssuedStartNo As Integer
    Private mvarCurrencyCode As String ''Code of Currency for multicurrency
    Private mvarChequeType As Integer

    ''' <summary>
    ''' Set by GetRecord through gBranchName when the branch code is above zero, and by
    ''' isValidBranch when the branch master row is found.
    ''' </summary>
    Public BranchName As String

    ''' <summary>
    ''' Holds messages from the checks and from PassReject. Appended messages end in "|", but some
    ''' checks replace whatever text was already there.
    ''' </summary>
    Public ErrorStr As String

    Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property
    Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Property StartNo() As Integer
        Get
            StartNo = mvarStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartNo = Value
        End Set
    End Property
    Property NoofBooks() As Integer
        Get
            NoofBooks = mvarNoofBooks
        End Get
        Set(ByVal Value As Integer)
            mvarNoofBooks = Value
        End Set
    End Property

    Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property
    Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Property LastIssuedStartNo() As Integer
        Get
            LastIssuedStartNo = mvarLastIssuedStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarLastIssuedStartNo = Value
        End Set
    End Property
    Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property

    Property ChequeType() As Integer
        Get
            ChequeType = mvarChequeType
        End Get
        Set(ByVal Value As Integer)
            mvarChequeType = Value
        End Set
    End Property


    ''' <summary>
    ''' Turned on by isValidGeneral when the bank parameters require a branch. Nothing in this class
    ''' sets it back to False, so it stays on for the life of the instance.
    ''' </summary>
    Private blnIsBrInputReqd As Boolean = False
    ''' <summary>
    ''' Working row for the entry. Row 0 is read by FillProperties and written by FillRs, so the
    ''' table must hold a row before either of them runs.
    ''' </summary>
    Private rsMain As DataTable = New DataTable

    ''' <summary>
    ''' Copies row 0 into the properties, turning a null number into 0, a null string into "" and a
    ''' null date into DBNull, so no property holds Nothing after a load. An empty table makes
    ''' Rows(0) throw, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Pages = IIf(IsDBNull(.Rows(0)("Pages")), 0, .Rows(0)("Pages"))
                Series = IIf(IsDBNull(.Rows(0)("Series")), "", .Rows(0)("Series"))
                StartNo = IIf(IsDBNull(.Rows(0)("StartNo")), 0, .Rows(0)("StartNo"))
                LastIssuedStartNo = IIf(IsDBNull(.Rows(0)("LastIssuedStartNo")), 0, .Rows(0)("LastIssuedStartNo"))
                NoofBooks = IIf(IsDBNull(.Rows(0)("NoOfBooks")), 0, .Rows(0)("NoOfBooks"))
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), DBNull.Value, .Rows(0)("EntryDate"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                AuthoDate = IIf(IsDBNull(.Rows(0)("AuthoDate")), DBNull.Value, .Rows(0)("AuthoDate"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarCurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                ChequeType = IIf(IsDBNull(.Rows(0)("ChequeType")), 0, .Rows(0)("ChequeType"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: a 0 or "" goes back as DBNull, so a null column survives a load
    ''' and save unchanged (null Pages becomes 0, then DBNull). BranchCode, LastIssuedStartNo,
    ''' Authorised and Status are written as they are, so 0 is stored as 0. Auto is not written, so
    ''' row 0 keeps the key it was loaded with.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = BranchCode
                .Rows(0)("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
                .Rows(0)("Series") = IIf(Series = "", DBNull.Value, Series)
                .Rows(0)("StartNo") = IIf(StartNo = 0, DBNull.Value, StartNo)
                .Rows(0)("NoOfBooks") = IIf(NoofBooks = 0, DBNull.Value, NoofBooks)
                .Rows(0)("LastIssuedStartNo") = LastIssuedStartNo
                ' A date loaded as DBNull is not Nothing, so it is written back unchanged as
                ' DBNull.
                .Rows(0)("EntryDate") = IIf(IsNothing(EntryDate), DBNull.Value, EntryDate)
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("AuthoDate") = IIf(IsNothing(AuthoDate), DBNull.Value, AuthoDate)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Status") = Status
                .Rows(0)("CurrencyCode") = IIf(mvarCurrencyCode = "", DBNull.Value, mvarCurrencyCode)
                .Rows(0)("ChequeType") = IIf(ChequeType = 0, DBNull.Value, ChequeType)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the entry with key lgAuto into rsMain and the properties; the dt argument is not used.
    ''' It returns True only when a row is found. Otherwise it falls through and returns False,
    ''' leaving the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim adoRs As New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn

        Try
            adoRs = New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
            rsMain = adoRs.GetRecord(lgAuto, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                If BranchCode > 0 Then
                    BranchName = gBranchName(BranchCode)
                End If
                Return True
            End If
            adoRs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties through the data class. The summary is touched only in Insert mode, so
    ''' authorising an entry later with Update does not count its books twice.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim blnRecExist As Boolean
        Dim blnSuccess As Boolean
        Dim dtRow As DataRow
        Dim adoRs As New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
        Dim objBchkBookSum As New bChequeBookSummary
        Dim dteSystemDate As Object

        Try
            adoRs = New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' rsMain is replaced by whatever the data class returns for key 0. The new row is
                ' then built from that table's columns, and the entry date comes from the working
                ' date, not from the caller.
                GetRecord(0)
                dtRow = rsMain.NewRow
                dteSystemDate = FetchWorkingDate(0)
                EntryDate = dteSystemDate
                rsMain.Rows.Add(dtRow)
            End If
            ' Example: Pages 50 and NoofBooks 4 add 4 to Pages50. A page size outside the five
            ' constants changes no count, but the summary is still saved. It is inserted with this
            ' BranchCode when the branch had no summary row.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert AndAlso BranchCode > 0 Then
                objBchkBookSum = New bChequeBookSummary
                blnRecExist = objBchkBookSum.GetRecord(BranchCode)
                Select Case Pages
                    Case CSTPAGE10
                        objBchkBookSum.Pages10 = objBchkBookSum.Pages10 + NoofBooks
                    Case CSTPAGE20
                        objBchkBookSum.Pages20 = objBchkBookSum.Pages20 + NoofBooks
                    Case CSTPAGE25
                        objBchkBookSum.Pages25 = objBchkBookSum.Pages25 + NoofBooks
                    Case CSTPAGE50
                        objBchkBookSum.Pages50 = objBchkBookSum.Pages50 + NoofBooks
                    Case CSTPAGE100
                        objBchkBookSum.Pages100 = objBchkBookSum.Pages100 + NoofBooks
                End Select
                If blnRecExist Then
                    blnSuccess = objBchkBookSum.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                Else
                    objBchkBookSum.BranchCode = BranchCode
                    blnSuccess = objBchkBookSum.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End If
            End If
            ' FillRs runs after the insert step has set EntryDate, so the working date reaches row
            ' 0. The value returned is the result of this save.
            FillRs()
            blnSuccess = adoRs.InsertUpdateRecord(rsMain)
            adoRs = Nothing
            Return blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Authorises or rejects entry lgAuto, recording iSpr as the supervisor on a pass. A missing
    ''' entry is reported through ErrorStr with Msg0772, and the function returns its default False.
    ''' </summary>
    Public Function PassReject(ByVal lgAuto As Integer, ByVal iSpr As Integer, ByVal intPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        Dim objChkBookStockHO As New bChequeBookStockTrnHO
        Dim objBchkBookSum As New bChequeBookSummary
        Dim objInwChkTrn As New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
        Dim i As Integer
        Dim intStartPage As Integer
        Dim blnSuccess As Boolean
        Dim dteAuthoDate As Object
        Try
            objChkBookStockHO = New bChequeBookStockTrnHO
            objBchkBookSum = New bChequeBookSummary
            dteAuthoDate = FetchWorkingDate(0)
            blnSuccess = GetRecord(lgAuto)
            If Not blnSuccess Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0772") & "|"
                Exit Function
            End If
            If intPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                objInwChkTrn = New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
                ' Delete only marks the row; the data class's save applies the removal. Pages and
                ' NoofBooks still hold the values FillProperties read before the delete, and the
                ' summary update below uses them.
                rsMain.Rows(0).Delete()
                blnSuccess = objInwChkTrn.InsertUpdateRecord(rsMain)
                If blnSuccess AndAlso BranchCode > 0 AndAlso objBchkBookSum.GetRecord(BranchCode) Then
                    ' UpdateSummarisedPosition reads the row again and takes the books off its page count;
                    ' a branch without a summary row skips it and counts as a success.
                    blnSuccess = objBchkBookSum.UpdateSummarisedPosition(BranchCode, Pages, -NoofBooks)
                End If
            ElseIf intPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                'this is to issue the cheque Book to branch
                intStartPage = StartNo
                ' Makes one stock record per book, each starting where the last ended: StartNo
                ' 101, Pages 25 and NoofBooks 3 give start pages 101, 126 and 151. The same object
                ' is reused, with every field set again before each insert. NoofBooks 0 makes no
                ' stock record, and each insert's result is overwritten by the save below.
                For i = 1 To NoofBooks
                    With objChkBookStockHO
                        .Status = 0
                        .BranchCode = BranchCode
                        .Pages = Pages
                        .Series = Series
                        .StartPage = intStartPage
                        .CurrencyCode = CurrencyCode
                        .ChequeType = ChequeType
                        intStartPage = intStartPage + .Pages
                        blnSuccess = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End With
                Next i
                ' Authorised, AuthoDate and Supervisor reach row 0 through FillRs inside
                ' InsertUpdateRecord. Update mode leaves the branch summary untouched.
                AuthoDate = dteAuthoDate
                Authorised = 1
                Supervisor = iSpr
                blnSuccess = InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            End If
            ' An intPassReject value that is neither Pass nor Reject skips both branches and
            ' returns the True that GetRecord gave.
            PassReject = blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        Finally
            objChkBookStockHO = Nothing
            objBchkBookSum = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch and supervisor filters straight to the data class; the defaults send 0 for
    ''' both.
    ''' </summary>
    Public Function GetListForAutho(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Try
            Dim adoRs As New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
            GetListForAutho = adoRs.GetListForAuthorisation(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAutho", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes its arguments straight to the data class. Its blnIsBrInputReqd parameter hides the
    ''' field of the same name and does not change it.
    ''' </summary>
    Public Function GetListForValidation(ByVal intPages As Short, _
                    ByVal strSeries As String, _
                    ByVal lgNoofBooks As Integer, _
                    ByVal lgBranchCode As Integer, _
                    ByVal lgStartNo As Integer, _
                    Optional ByVal blnIsBrInputReqd As Boolean = True) As DataTable

        Dim objInwChkTrn As New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
        Dim rsTemp As New DataTable

        Try
            objInwChkTrn = New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
            rsTemp = objInwChkTrn.GetListForValidation(intPages, strSeries, lgNoofBooks, lgBranchCode, lgStartNo, blnIsBrInputReqd)
            objInwChkTrn = Nothing
            GetListForValidation = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForValidation", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Runs every check rather than stopping at the first failure, so ErrorStr can hold several
    ''' messages. It returns False when any check fails.
    ''' </summary>
    Private Function isValidGeneral() As Boolean
        Dim objParameter As bBankParameters
        Try
            ''check the flag for branch & if Branch Code is empty then show error
            isValidGeneral = True

            ' If the bank parameter record cannot be read, the branch requirement keeps its
            ' current value.
            objParameter = New bBankParameters
            If objParameter.GetRecord = True Then
                If objParameter.BrReqdForHOChqStkIssue = EnumClass.CheckEnum.Check_Yes Then
                    blnIsBrInputReqd = True
                End If
            End If

            ' With BranchCode 0 and no branch required, no branch is looked up through
            ' isValidBranch.
            If BranchCode = 0 And blnIsBrInputReqd = True Then
                isValidGeneral = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0773") & "|"
            ElseIf BranchCode <> 0 AndAlso isValidBranch(BranchCode) = False Then
                isValidGeneral = False
            End If

            ''check for startno
            If StartNo = 0 Then
                isValidGeneral = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0250") & "|"
            ElseIf ValidStartNo(StartNo, Pages) = False Then
                isValidGeneral = False
            End If
            If NoofBooks = 0 Then
                isValidGeneral = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0774") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidGeneral", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to BusinessCommon.ValidStartCheqBookNo, which fills strMsg on failure. That text
    ''' is added to ErrorStr as given, with no separator of its own.
    ''' </summary>
    Private Function ValidStartNo(ByVal StartNumber As Integer, ByVal Pages As Short) As Boolean

        Dim objComm As New BusinessCommon
        Dim strMsg As String = ""
        Try
            ValidStartNo = True
            objComm = New BusinessCommon
            If Not objComm.ValidStartCheqBookNo(StartNumber, Pages, strMsg) Then
                ValidStartNo = False
                ErrorStr = ErrorStr & strMsg
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ValidStartNo", g_modName)
        Finally
            objComm = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Entry point for validation. The already-issued check runs only after the general checks
    ''' pass, so its message never appears with theirs.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            IsValid = True
            If Not isValidGeneral() Then
                IsValid = False
                Exit Function
            End If
            If Not isValidForIssue() Then
                IsValid = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Asks the data class whether this start number is already issued for the same page size,
    ''' series, branch and currency. A match replaces ErrorStr with Msg0775 and fails the check.
    ''' </summary>
    Private Function isValidForIssue() As Boolean
        Dim mvarInwChkTrn As Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
        Try
            mvarInwChkTrn = New Solroza.Banking.CBS.CBSData.dHOInwardChqTrn
            If mvarInwChkTrn.IsGivenStartNoIssued(StartNo, Pages, Series, BranchCode, CurrencyCode) = True Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0775") & "|"
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidForIssue", g_modName)
        Finally
            mvarInwChkTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks the branch up in the branch master. A found branch also sets BranchName; a missing one
    ''' replaces ErrorStr with Msg0190.
    ''' </summary>
    Private Function isValidBranch(ByVal lgBranch As Integer) As Boolean
        Dim objBranch As New bBranchMaster
        Try
            isValidBranch = True
            objBranch = New bBranchMaster
            If objBranch.GetRecord(lgBranch) Then
                BranchName = objBranch.Name
            Else
                isValidBranch = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0190")
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidBranch", g_modName)
        End Try
    End Function

End Class
