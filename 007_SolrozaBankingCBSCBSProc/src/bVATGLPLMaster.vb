' Holds the VAT settings for one GL/PL account and computes and posts VAT for a range of accounts.
' The settings are the account, a tax flag, a pattern number, a clause, a credit account,
' authorisation fields, status, and the last VAT figures and period. Values move from the
' dVATGLPLMaster table in rsMain into the fields through FillProperties, and back through FillRs
' before dVATGLPLMaster.InsertUpdateRecord saves them. Because rsMain row 0 is that shared buffer,
' GetRecord or the insert path must fill it before FillRs, RecordChanges or FillProperties run.
' CalculateVAT prices each account from branch-wise net amounts and, when asked, saves the rows
' and posts debit journals and VAT payment rows through ApplyVAT.
#Region "Imports"
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Functions
#End Region

Public Class bVATGLPLMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch so that a wrapped error names this class as its
    ''' source.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bVATGLPLMaster"
    'local variable(s) to hold property value(s)
    Private mvarGlPlAcNo As Double 'local copy
    ''' <summary>
    ''' FillRs stores 0 as DBNull, so a stored 0 and a stored null both read back as 0.
    ''' </summary>
    Private mvarIsTaxApplicable As Short 'local copy
    Private mvarVATPatternNo As String 'local copy
    Private mvarClause As String 'local copy
    ''' <summary>
    ''' IsValid requires this to be a valid account of base type GLPL, and ApplyVAT puts it into
    ''' each journal narration.
    ''' </summary>
    Private mvarAcNoForCredit As Double 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    ''' <summary>
    ''' PassReject sets this to the Authorised value before saving the record.
    ''' </summary>
    Private mvarIsAuthorised As Short 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthoriseNode As Integer 'local copy
    ''' <summary>
    ''' New records are saved with 0, and PassReject sets Pass or Rejected.
    ''' </summary>
    Private mvarStatus As Integer 'local copy
    ''' <summary>
    ''' This is not a table column. GetRecord sets it to the RateID of the pattern valid on the
    ''' working date, or to 0 when none is valid, and FillRs never writes it.
    ''' </summary>
    Private mvarTDSRate As Single
    ''' <summary>
    ''' Neither FillProperties nor FillRs touches this field, so it holds only what a caller
    ''' assigns.
    ''' </summary>
    Private mvarEntryDate As Object
    ''' <summary>
    ''' Declared as Object although its property is Decimal. The getter converts it, so a field
    ''' never assigned reads back as 0.
    ''' </summary>
    Private mvarDrVATAmount As Object
    Private mvarVATAppliedOnAmount As Object

    ''' <summary>
    ''' Declared as Object so it can hold either a date or the empty string that FillProperties puts
    ''' in when the stored value is not a date.
    ''' </summary>
    Private mvarVATFromDate As Object
    Private mvarVATToDate As Object
    ''' <summary>
    ''' Collects messages from InsertUpdateRecord and GetVATAmount, each ending in "|". IsValid
    ''' fills its own ByRef parameter of the same name instead.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Row 0 of this table is the working record. GetRecord loads it, FillProperties reads it,
    ''' RecordChanges compares against it, FillRs writes to it and the data layer saves it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' CalculateVAT loads the branch here to decide whether VAT applies to it at all.
    ''' </summary>
    Private objBr As bBranchMaster
    Public Property VATFromDate() As Object
        Get
            VATFromDate = mvarVATFromDate
        End Get
        Set(ByVal Value As Object)
            mvarVATFromDate = Value
        End Set
    End Property
    Public Property VATToDate() As Object
        Get
            VATToDate = mvarVATToDate
        End Get
        Set(ByVal Value As Object)
            mvarVATToDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Getter and setter convert between Decimal and the Object field, so DBNull must be removed
    ''' before assignment, which FillProperties does.
    ''' </summary>
    Public Property DRVatAmount() As Decimal
        Get
            DRVatAmount = mvarDrVATAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDrVATAmount = Value
        End Set
    End Property
    Public Property VATAppliedOnAmount() As Decimal
        Get
            VATAppliedOnAmount = mvarVATAppliedOnAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarVATAppliedOnAmount = Value
        End Set
    End Property
    Public Property TDSRate() As Single
        Get
            TDSRate = mvarTDSRate
        End Get
        Set(ByVal Value As Single)
            mvarTDSRate = Value
        End Set
    End Property
    Public Property GlPlAcNo() As Double
        Get
            GlPlAcNo = mvarGlPlAcNo
        End Get
        Set(ByVal Value As Double)
            mvarGlPlAcNo = Value
        End Set
    End Property

    Public Property IsTaxApplicable() As Short
        Get
            IsTaxApplicable = mvarIsTaxApplicable
        End Get
        Set(ByVal Value As Short)
            mvarIsTaxApplicable = Value
        End Set
    End Property

    Public Property TaxPatternNo() As String
        Get
            TaxPatternNo = mvarVATPatternNo
        End Get
        Set(ByVal Value As String)
            mvarVATPatternNo = Value
        End Set
    End Property

    Public Property Clause() As String
        Get
            Clause = mvarClause
        End Get
        Set(ByVal Value As String)
            mvarClause = Value
        End Set
    End Property

    Public Property AcNoForCredit() As Double
        Get
            AcNoForCredit = mvarAcNoForCredit
        End Get
        Set(ByVal Value As Double)
            mvarAcNoForCredit = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property IsAuthorised() As Short
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsAuthorised = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoriseNode() As Integer
        Get
            AuthoriseNode = mvarAuthoriseNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoriseNode = Value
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


    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) into the properties, reading DBNull as 0 or an empty string. Rows(0) must
    ''' exist; an empty table throws, and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        ' This local shadows the field but refers to the same DataTable, so every read and write
        ' below acts on the shared buffer.
        Dim rsMain As DataTable = Me.rsMain
        Try
            ' IIf evaluates both branches, so each named column must exist in the table even when
            ' its value is null, or the lookup throws and is wrapped.
            GlPlAcNo = IIf(IsDBNull(rsMain.Rows(0)("GlPlAcNo")), 0, rsMain.Rows(0)("GlPlAcNo"))
            IsTaxApplicable = IIf(IsDBNull(rsMain.Rows(0)("IsTaxApplicable")), 0, rsMain.Rows(0)("IsTaxApplicable"))
            ' Read as vatPatternNo while FillRs writes VATPatternNo. DataTable falls back to a
            ' case-insensitive column match when no exact match exists, so both reach the same
            ' column.
            TaxPatternNo = IIf(IsDBNull(rsMain.Rows(0)("vatPatternNo")), "", rsMain.Rows(0)("vatPatternNo"))
            Clause = IIf(IsDBNull(rsMain.Rows(0)("Clause")), "", rsMain.Rows(0)("Clause"))
            AcNoForCredit = IIf(IsDBNull(rsMain.Rows(0)("AcNoForCredit")), 0, rsMain.Rows(0)("AcNoForCredit"))
            OperatorID = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            EntryNode = IIf(IsDBNull(rsMain.Rows(0)("EntryNode")), 0, rsMain.Rows(0)("EntryNode"))
            IsAuthorised = IIf(IsDBNull(rsMain.Rows(0)("IsAuthorised")), 0, rsMain.Rows(0)("IsAuthorised"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
            AuthoriseNode = IIf(IsDBNull(rsMain.Rows(0)("AuthoriseNode")), 0, rsMain.Rows(0)("AuthoriseNode"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            VATAppliedOnAmount = IIf(IsDBNull(rsMain.Rows(0)("VATAppliedOnAmount")), 0, rsMain.Rows(0)("VATAppliedOnAmount"))
            DRVatAmount = IIf(IsDBNull(rsMain.Rows(0)("DRVatAmount")), 0, rsMain.Rows(0)("DRVatAmount"))
            ' Any value IsDate rejects, DBNull included, becomes an empty string rather than 0.
            ' FillRs turns that back into DBNull.
            VATFromDate = IIf(IsDate(rsMain.Rows(0)("VATFromDate")), rsMain.Rows(0)("VATFromDate"), "")
            VATToDate = IIf(IsDate(rsMain.Rows(0)("VATToDate")), rsMain.Rows(0)("VATToDate"), "")
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties: copies the properties into Rows(0) and writes 0 or "" as
    ''' DBNull, so a round trip keeps the defaults. For example, GlPlAcNo 0 is saved as DBNull and
    ''' read back as 0. Rows(0) must already exist; the insert path adds it.
    ''' </summary>
    Private Sub FillRs()
        Dim rsMain As DataTable = Me.rsMain
        Try
            ' Because zero means null, Status 0, which every insert sets, is saved as DBNull, as
            ' is any other field holding 0.
            rsMain.Rows(0)("GlPlAcNo") = IIf(GlPlAcNo = 0, DBNull.Value, GlPlAcNo)
            rsMain.Rows(0)("IsTaxApplicable") = IIf(IsTaxApplicable = 0, DBNull.Value, IsTaxApplicable)
            rsMain.Rows(0)("VATPatternNo") = IIf(TaxPatternNo = "", DBNull.Value, TaxPatternNo)
            rsMain.Rows(0)("Clause") = IIf(Clause = "", DBNull.Value, Clause)
            rsMain.Rows(0)("AcNoForCredit") = IIf(AcNoForCredit = 0, DBNull.Value, AcNoForCredit)
            rsMain.Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            rsMain.Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            rsMain.Rows(0)("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
            rsMain.Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            rsMain.Rows(0)("AuthoriseNode") = IIf(AuthoriseNode = 0, DBNull.Value, AuthoriseNode)
            rsMain.Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
            rsMain.Rows(0)("VATAppliedOnAmount") = IIf(VATAppliedOnAmount = 0, DBNull.Value, VATAppliedOnAmount)
            rsMain.Rows(0)("DRVatAmount") = IIf(DRVatAmount = 0, DBNull.Value, DRVatAmount)
            ' The empty string that FillProperties uses for a missing date fails IsDate here and
            ' goes back to DBNull.
            rsMain.Rows(0)("VATFromDate") = IIf(IsDate(VATFromDate), VATFromDate, DBNull.Value)
            rsMain.Rows(0)("VATToDate") = IIf(IsDate(VATToDate), VATToDate, DBNull.Value)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub
    Private Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Loads the record for pGLPLAcNo into rsMain and the properties, then fetches the rate of its
    ''' pattern that is valid on FetchWorkingDate(0). Returns True only when a row exists. With no
    ''' row it returns False, rsMain holds the empty table, and the properties keep their earlier
    ''' values.
    ''' </summary>
    Public Function GetRecord(ByVal pGLPLAcNo As Double) As Boolean
        Dim objpattern As bVATPattern
        Dim ds As dVATGLPLMaster
        Try
            objpattern = New bVATPattern
            ds = New dVATGLPLMaster()
            ' Replaces rsMain on every call, so a caller such as InsertUpdateRecord gets whatever
            ' table the data layer returns, even an empty one.
            Me.rsMain = ds.GetRecord(pGLPLAcNo, Nothing)
            If (Me.rsMain.Rows.Count <> 0) Then
                FillProperties()
                GetRecord = True
                ' The pattern is looked up by the TaxPatternNo just filled from the row. Without a
                ' valid pattern on that working date the rate falls to 0 and the result is still
                ' True.
                If objpattern.GetValidRecForPatNoDate(Me.TaxPatternNo, Me.FetchWorkingDate(0)) = True Then
                    Me.mvarTDSRate = objpattern.RateID
                Else
                    Me.mvarTDSRate = 0
                End If

            End If
            ' Jumps out of the Try. The Finally block still runs and releases both helper objects.
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        Finally
            ds = Nothing
            objpattern = Nothing
        End Try
ExitProc:
        Exit Function
    End Function

    ''' <summary>
    ''' Passes through the table built by the data layer unchanged. Failures are wrapped with this
    ''' method's name.
    ''' </summary>
    Public Function GetListForReport() As DataTable
        Dim ds As dVATGLPLMaster
        Try
            ds = New dVATGLPLMaster()
            GetListForReport = ds.GetListForReport
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForReport", gModuleName)
        Finally
            ds = Nothing
        End Try
ExitProc:
        Exit Function

    End Function


    ''' <summary>
    ''' Also a pass-through to the data layer, wrapped the same way on failure.
    ''' </summary>
    Public Function GetListOfAc() As DataTable
        Dim ds As dVATGLPLMaster
        Try
            ds = New dVATGLPLMaster()
            GetListOfAc = ds.GetListOfAc()
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListOfAc", gModuleName)
        Finally
            ds = Nothing
        End Try
ExitProc:
        Exit Function
    End Function

    ''' <summary>
    ''' Saves the current properties. Insert mode refuses when a row for GlPlAcNo exists with Status
    ''' other than 9; otherwise it reloads through GetRecord, adds a row and forces Status 0. Update
    ''' mode logs the differences against rsMain through RecordChanges, so rsMain must hold the row
    ''' loaded by GetRecord. Both modes then run FillRs, save through the data layer and refill the
    ''' properties.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim ds As dVATGLPLMaster
        Try
            ds = New dVATGLPLMaster()
            ' Clears the message list so the check below starts empty.
            Me.ErrorStr = "" & ""
            Dim rsTmp As DataTable

            If UpdateMode = DataUpdateEnum.Insert Then
                rsTmp = ds.GetRecord(GlPlAcNo, Nothing)
                ' Only an existing row with Status 9 may be written over by a new insert. Any
                ' other status adds a message and returns False without saving.
                If rsTmp.Rows.Count <> 0 Then
                    'insert mode
                    If rsTmp.Rows(0)("Status") = 9 Then
                    Else
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0001") & "|"
                        InsertUpdateRecord = False
                        GoTo ExitLine
                    End If

                End If
                ' GetRecord below replaces this table with the one from the data layer, which has
                ' the columns NewRow needs. If a Status 9 row exists, GetRecord also copies its
                ' stored values into the properties.
                Me.rsMain = New DataTable
                GetRecord(GlPlAcNo)
                If Trim(Me.ErrorStr) = "" Then
                    Dim NewRow As DataRow
                    ' The new row takes the table's schema. When no row existed, the returned
                    ' table is empty and this row becomes the Rows(0) that FillRs writes.
                    NewRow = Me.rsMain.NewRow
                    Me.rsMain.Rows.Add(NewRow)
                Else
                    Me.IsAuthorised = 0
                    Me.Supervisor = 0
                    Me.AuthoriseNode = 0
                End If
                ' Every insert starts at Status 0, which FillRs stores as DBNull.
                Me.Status = 0
            End If
            If UpdateMode = DataUpdateEnum.Update Then
                ' Must run before FillRs, while Rows(0) still holds the stored values. Otherwise
                ' the old and new values would already match and nothing would be logged.
                RecordChanges()
            End If
            FillRs()
            Dim ExeSuccess As Boolean = ds.InsertUpdateRecord(Me.rsMain)
            ' Reads the row back, so fields saved as DBNull return as 0 or empty strings.
            FillProperties()
            'ONLY FOR INSERT MODE
            If UpdateMode = DataUpdateEnum.Insert Then
                ' A branch code of 0 is recorded as 9999 in the change history, the same default
                ' RecordChanges uses. The public field itself keeps the new value.
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ' One history entry records the new account number under the operator and node the
                ' caller set in CorrectedOpr and CorrectedNode.
                ADDChangeHistory(CorrectedBranchCode, "VATGLPLMaster", "GlPlAcNo", GlPlAcNo, "New GlPlAcNo " & GlPlAcNo, GlPlAcNo, 0, CorrectedOpr, CorrectedOpr, DataUpdateEnum.Insert, CorrectedNode, GlPlAcNo, 0, Nothing, Nothing, 0)
            End If
            ds = Nothing
            ' The result is the data layer's save flag. In insert mode the history entry above is
            ' written whatever that flag is.
            InsertUpdateRecord = ExeSuccess
            GoTo ExitLine
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
ExitLine:
        Exit Function
    End Function

    ''' <summary>
    ''' Reloads the record, marks it authorised by pnSpr at pNodeId, sets Status to Pass or Rejected
    ''' and saves it in update mode. RecordChanges therefore logs IsAuthorised, AuthoriseNode and
    ''' Status; Supervisor is written but not compared. Returns False when the record is missing,
    ''' the save fails, or pntPassReject is neither Pass nor Reject.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pGLPLAcNo As Double, ByVal pNodeId As Short, ByVal pntPassReject As TransactionPassRejectEnum) As Boolean
        Dim mWorkingDate As Object
        Try
            mWorkingDate = gWorkingDateOfHO()
            PassReject = False
            If Me.GetRecord(pGLPLAcNo) Then
                Me.IsAuthorised = TransactionAuthoriseEnum.Authorised
                Me.Supervisor = pnSpr
                Me.AuthoriseNode = pNodeId
                If pntPassReject = TransactionPassRejectEnum.Pass Then
                    Me.Status = TransactionStatusEnum.Pass
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                        PassReject = True
                    End If
                ElseIf pntPassReject = TransactionPassRejectEnum.Reject Then
                    Me.Status = TransactionStatusEnum.Rejected
                    If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then

                        PassReject = True
                    End If
                End If
            End If
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "PassReject", gModuleName)
        Finally
        End Try
ExitProc:
        Exit Function
    End Function
    ''' <summary>
    ''' Runs every check and collects all the messages, so the caller sees every problem at once.
    ''' Both accounts must exist, be of GLPL base type and pass IsValidAccount. A new record
    ''' (IsUpdate False) must not match a stored row with a non-rejected status. TaxPatternNo must
    ''' have at least one pattern row.
    ''' </summary>
    Public Function IsValid(ByRef ErrorStr As String) As Boolean
        Dim objPattern As bVATPattern
        Dim objAccount As bAccounts
        Dim objtds As dVATGLPLMaster
        Dim rsTmp As DataTable
        Dim mEntryDate As Object = EntryDate
        ' This is the ByRef parameter, which shadows the class field, so the field is left
        ' unchanged.
        ErrorStr = ""
        IsValid = True
        Try
            objPattern = New bVATPattern
            objAccount = New bAccounts
            objtds = New dVATGLPLMaster()
            ' The same bAccounts object is loaded twice, first for GlPlAcNo and then for
            ' AcNoForCredit, and its BaseType and ErrorStr are read straight after each load.
            If objAccount.GetRecord(GlPlAcNo, Nothing, 0, 0, True, True) Then
                If objAccount.BaseType = BaseTypeEnum.GLPL Then
                    'VALID GLHEADACNO
                    If objAccount.IsValidAccount Then
                    Else
                        ErrorStr = ErrorStr & GlPlAcNo & " - " & objAccount.ErrorStr
                        IsValid = False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0001") & "|"
                    IsValid = False
                End If
            Else
                ErrorStr = ErrorStr & GlPlAcNo & " - " & objAccount.ErrorStr
                IsValid = False
            End If
            ' The credit account is checked even when the first account failed, so both problems
            ' can be reported together.
            If objAccount.GetRecord(AcNoForCredit, Nothing, 0, 0, True, True) Then
                If objAccount.BaseType = BaseTypeEnum.GLPL Then
                    'VALID GLHEADACNO
                    If objAccount.IsValidAccount Then
                    Else
                        ErrorStr = ErrorStr & AcNoForCredit & " - " & objAccount.ErrorStr
                        IsValid = False
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0002") & "|"
                    IsValid = False
                End If
            Else
                ErrorStr = ErrorStr & AcNoForCredit & " - " & objAccount.ErrorStr & "|"
                IsValid = False
            End If
            If IsValid Then
                ' The duplicate check runs only for new entries and only after both account checks
                ' passed. A stored row with Status Rejected does not block a new entry.
                If Not Me.IsUpdate Then
                    rsTmp = objtds.GetRecord(GlPlAcNo, Nothing)
                    If rsTmp.Rows.Count <> 0 Then
                        If Not IsDBNull(rsTmp.Rows(0)("Status")) And rsTmp.Rows(0)("Status") <> TransactionStatusEnum.Rejected Then
                            IsValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0003") & "|"
                        End If
                    End If
                End If
            End If
            ' The pattern check runs whatever the account results, and adds its message when the
            ' pattern number has no rows at all.
            If objPattern.GetListForPatternNo(TaxPatternNo).Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0004") & "|"
                IsValid = False
            End If
            GoTo ExitLine
        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsValid", gModuleName)
        Finally
            objAccount = Nothing
            objPattern = Nothing
            objtds = Nothing
        End Try
ExitLine:
    End Function
    ''' <summary>
    ''' Uses the pattern number stored for pGLPLAcNo and the pattern valid on pWorkingDate, and
    ''' returns VAT through pRetVATAmount as pAmount × Rate / 100 when pAmount exceeds Limit. With
    ''' Rate 2 and Limit 20000, an amount of 50000 gives 1000, while 20000 gives 0 because the test
    ''' is strict. An account with no stored row throws at Rows(0).
    ''' </summary>
    Public Function GetVATAmount(ByVal pGLPLAcNo As Double, ByVal pAmount As Decimal, ByVal pWorkingDate As Object, ByRef pRetVATAmount As Decimal) As Boolean
        'Method calculates TDS amount if any taxable Record found for pGLHeadAcNo.WorkingDate and Pattern Date Valid
        Dim objTDS As bVATGLPLMaster
        Dim objPatt As bVATPattern
        Dim ds As dVATGLPLMaster
        Dim rsTmp As DataTable
        Try
            ' A separate instance is used, so the properties and rsMain of this object are not
            ' overwritten.
            objTDS = New bVATGLPLMaster
            objPatt = New bVATPattern
            ds = New dVATGLPLMaster()
            Dim Rate As Single, Limit As Decimal, TDSAmount As Decimal
            rsTmp = ds.GetRecord(pGLPLAcNo, Nothing)
            ' The pattern number comes straight from the stored row instead of from this object's
            ' TaxPatternNo.
            If objPatt.GetValidRecForPatNoDate(rsTmp.Rows(0).Item("VATPatternNo"), pWorkingDate) Then
                'Pattern Found
                Rate = objPatt.RateID
                Limit = objPatt.Limit
                If objTDS.GetRecord(pGLPLAcNo) Then
                    ' Strictly greater than, unlike CalculateVAT, which charges at an amount equal
                    ' to its limit. When this test fails, TDSAmount keeps its default of 0.
                    If pAmount > Limit Then
                        TDSAmount = (pAmount * Rate) / 100
                    End If
                Else
                    ' Appended to this instance's ErrorStr field with a "|" terminator.
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0005") & "|"
                    pRetVATAmount = 0
                    GetVATAmount = False
                End If
                pRetVATAmount = TDSAmount
                GetVATAmount = True
            Else
                ' No pattern is valid on pWorkingDate, so the method reports failure with a zero
                ' amount.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0006") & "|"
                GetVATAmount = False
                pRetVATAmount = 0
            End If
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetVATAmount", gModuleName)
        Finally
            rsTmp = Nothing
            objTDS = Nothing
            objPatt = Nothing
        End Try
ExitProc:
    End Function

    ''' <summary>
    ''' Passes the account and date range to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetNetAmountInAcBetweenDate(ByVal pGLPLAcNo As Double, ByVal pFromDate As Object, ByVal pToDate As Object) As DataTable
        Dim ds As dVATGLPLMaster
        Try
            ds = New dVATGLPLMaster()
            GetNetAmountInAcBetweenDate = ds.GetNetAmountInAcBetweenDate(pGLPLAcNo, pFromDate, pToDate)
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetNetAmountInAcBetweenDate", gModuleName)
        Finally
            ds = Nothing
        End Try
ExitProc:
    End Function
    ''' <summary>
    ''' Returns Nothing when the branch is not found or its IsVATApplicable is not 1. For each
    ''' account row in the range, VAT is charged on the branch-wise net amount from the latest of
    ''' pFromDate, LastApplyDate and VATFromDate up to pToDate. Results are written into the rows.
    ''' With pGivePartyEffect the rows are stamped with the period, saved and posted through
    ''' ApplyVAT; without it the table is only a preview.
    ''' </summary>
    Public Function CalculateVAT(ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pOpr As Integer, ByVal pBranchCode As Integer, ByVal pApplyDate As Object, ByVal pGivePartyEffect As Boolean) As DataTable
        'Method calculates Vat amount if found for pGLHeadAcNo.WorkingDate and Pattern Date Valid
        Dim ds As dVATGLPLMaster
        Dim rsTmp As DataTable
        Dim rsTmpNet As DataTable
        Try
            ds = New dVATGLPLMaster()
            Dim ApplyOnAmount As Decimal
            Dim VATAmount As Decimal
            Dim FromDate1 As Object
            ' Each row carries GlPlAcNo, LastApplyDate, VATFromDate, Limit, Rate and the columns
            ' written back below.
            rsTmp = ds.GetRecordsForAcNoAndDate(pFromAcNo, pToAcNo, pFromDate, pToDate)
            objBr = New bBranchMaster
            If objBr.GetRecord(pBranchCode) Then
                If objBr.IsVATApplicable <> 1 Then
                    CalculateVAT = Nothing
                    Exit Function
                End If
            Else
                CalculateVAT = Nothing
                Exit Function
            End If
            ' The start date moves forward past any earlier application and past the VAT start.
            ' With pFromDate before VATFromDate and VATFromDate before LastApplyDate, counting
            ' starts at LastApplyDate, so an amount counted in an earlier run is not counted
            ' again.
            For Each r As DataRow In rsTmp.Rows
                If IsDate(r("LastApplyDate")) Then
                    If CDate(r("LastApplyDate")) > CDate(pFromDate) Then
                        FromDate1 = CDate(r("LastApplyDate"))
                    Else
                        FromDate1 = CDate(pFromDate)
                    End If
                Else
                    FromDate1 = CDate(pFromDate)
                End If
                If IsDate(r("VATFromDate")) Then
                    If CDate(r("VATFromDate")) > CDate(FromDate1) Then
                        FromDate1 = CDate(r("VATFromDate"))
                    Else
                        FromDate1 = CDate(FromDate1)
                    End If
                Else
                    FromDate1 = CDate(FromDate1)
                End If
                ' Passes the row's account as both bounds, so the data layer sums only that
                ' account for the branch. Column 1 of the first result row is the amount used.
                rsTmpNet = ds.GetAmountForAcNoBetweenDateBrWise(r("GlPlAcNo"), r("GlPlAcNo"), FromDate1, pToDate, pBranchCode)
                If rsTmpNet Is Nothing Then
                    ApplyOnAmount = 0
                Else
                    If rsTmpNet.Rows.Count = 0 Then
                        ApplyOnAmount = 0
                    Else
                        ApplyOnAmount = IIf(IsDBNull(rsTmpNet.Rows(0)(1)), 1, rsTmpNet.Rows(0)(1))
                    End If
                End If
                ' A null Limit counts as 0, and a zero amount never attracts VAT. With Limit 50000
                ' and Rate 5, an amount of 100000 gives 5000 and 40000 gives 0. A negative amount
                ' fails against a 0 limit.
                If ApplyOnAmount >= IIf(IsDBNull(r("Limit")), 0, r("Limit")) And ApplyOnAmount <> 0 Then
                    ' A null or zero rate yields no VAT even when the amount passes the limit.
                    If IsDBNull(r("Rate")) Or (r("Rate") = 0) Then
                        VATAmount = 0
                    Else
                        VATAmount = ApplyOnAmount * (r("Rate") / 100)
                    End If

                Else
                    VATAmount = 0
                End If
                ' Written into the fetched rows so that the returned table, the save and ApplyVAT
                ' all see the same figures.
                r("DRVatAmount") = VATAmount
                r("VATAppliedOnAmount") = ApplyOnAmount
                ' Only an applied run records the period. ApplyVAT then copies these dates into
                ' the payment rows.
                If pGivePartyEffect Then
                    r("VATFromDate") = pFromDate
                    r("VATToDate") = pToDate
                End If
            Next
            If pGivePartyEffect Then
                ' The rows are saved before posting, and ApplyVAT reads the amounts from the same
                ' table.
                ds.InsertUpdateRecord(rsTmp)
                ApplyVAT(pBranchCode, pApplyDate, rsTmp, pOpr)
            End If
            CalculateVAT = rsTmp
            GoTo ExitProc
        Catch exp As Exception
            Throw LANVOVEXError(exp, "CalculateVAT", gModuleName)
        Finally
            ds = Nothing
            ' Clears only the local variable. The function result already holds the table
            ' reference, so the caller still receives the table.
            rsTmp = Nothing
            rsTmpNet = Nothing
        End Try
ExitProc:
    End Function
    ''' <summary>
    ''' For each row, posts one system-generated, pre-authorised debit journal of DRVatAmount on
    ''' GlPlAcNo dated pApplyDate, narrated with AcNoForCredit. pOpr acts as both operator and
    ''' supervisor. When that journal validates and inserts, a VAT payment row with Status 0 is
    ''' added and linked through DailyTrans.Autho1Name. Rows that fail are skipped, and the result
    ''' is True unless an exception occurs.
    ''' </summary>
    Private Function ApplyVAT(ByVal pBranchCode As Integer, ByVal pApplyDate As Object, ByVal pRsTmp As DataTable, ByVal pOpr As Integer) As Boolean
        Dim DailyTrans As bDailyTransactions
        Dim objVatPayment As bTrnVatPayment
        Try
            objVatPayment = New bTrnVatPayment
            DailyTrans = New bDailyTransactions()
            Dim r As DataRow

            For Each r In pRsTmp.Rows
                ' One bDailyTransactions object is reused for every row, with these properties
                ' assigned again on each pass.
                With DailyTrans
                    .CrDr = TransactionNatureEnum.Debit
                    .TrnType = TransactionTypeEnum.VAT
                    .AcNo = r("GlPlAcNo")
                    .TrnDate = CDate(pApplyDate)
                    .Amount = r("DRVatAmount")
                    .VoucherType = VoucherTypesEnum.JournalVoucher
                    .VoucherTakenFrom = ModuleTypesEnum.VAT
                    .OperatorID = pOpr
                    .Supervisor = pOpr
                    .Authorised = 1
                    .BranchCode = pBranchCode
                    .Particulars = String.Format(GetBusinessMessage(BusinessResource.CommonResource2, "Msg0007"), r("AcNoForCredit"))
                    .SystemGenerated = 1
                    .DenominationFlag = 1
                    If .IsValid Then
                        If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
                            With objVatPayment
                                .BranchCode = pBranchCode
                                .TrnDate = pApplyDate
                                ' The payment's transaction link is read from
                                ' DailyTrans.Autho1Name after the journal insert succeeds.
                                .DailyTrnNo = DailyTrans.Autho1Name
                                ' The period comes from the first row. Every row has the same
                                ' VATFromDate and VATToDate when CalculateVAT calls this with
                                ' pGivePartyEffect set.
                                .FromDate = pRsTmp.Rows(0)("VATFromDate")
                                .ToDate = pRsTmp.Rows(0)("VATToDate")
                                .VATOnAmount = r("VATAppliedOnAmount")
                                ' A null clause is stored as section 0.
                                .SectionNo = IIf(IsDBNull(r("Clause")), 0, r("Clause"))
                                .VATAmount = r("DRVatAmount")
                                .VATPatternNo = r("VATPatternNo")
                                .Status = 0
                                .InsertUpdateRecord(DataUpdateEnum.Insert)
                            End With
                        End If
                    End If
                End With
            Next
            Return True
        Catch exp As Exception
            Throw LANVOVEXError(exp, "ApplyVAT", gModuleName)
        Finally
            objVatPayment = Nothing
            DailyTrans = Nothing
            objVatPayment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only runs the BusinessCommon constructor. All fields start at their defaults until GetRecord
    ''' or a caller sets them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Filled once per RecordChanges call so that all history entries from one save share a batch
    ''' number.
    ''' </summary>
    Dim iBatchID As Integer
    ''' <summary>
    ''' Set when RecordChanges finds any difference between the stored row and the properties.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' The caller sets this before InsertUpdateRecord; it is recorded as both operator and
    ''' supervisor in every history entry.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' The caller sets this. True makes IsValid skip the duplicate-record check meant for new
    ''' entries.
    ''' </summary>
    Public IsUpdate As Boolean
    ''' <summary>
    ''' Compares rsMain Rows(0), the stored values, with the current properties for nine fields and
    ''' adds one old-and-new history entry per difference under a single batch ID. EntryNode,
    ''' Supervisor, the amounts and the dates are not compared. Rows(0) must exist, so GetRecord
    ''' must have loaded a row first.
    ''' </summary>
    Private Sub RecordChanges()
        Dim mWorkingDate As Object
        Dim objChangeHistory As bChangeHistory
        Try
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            ' The working date recorded with each entry is fetched for the corrected branch, so
            ' the 9999 default above also applies to the date lookup.
            mWorkingDate = FetchWorkingDate(CorrectedBranchCode)
            ' A new batch number is drawn on every call, even when no field turns out to differ.
            iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            Dim rsTemp As DataTable
            rsTemp = Me.rsMain
            objChangeHistory = New bChangeHistory
            ' Numeric columns are read through typed helpers, so stored values are compared as
            ' numbers of the property's type, not as raw objects.
            If GetDoubleValue(rsMain.Rows(0).Item("GlPlAcNo")) <> GlPlAcNo Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "GlPlAcNo", GetDoubleValue(rsMain.Rows(0).Item("GlPlAcNo")), "Old GlPlAcNo : " & GetDoubleValue(rsMain.Rows(0).Item("GlPlAcNo")), GlPlAcNo, "New GlPlAcNo: " & GlPlAcNo, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0).Item("IsTaxApplicable")) <> IsTaxApplicable Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "IsTaxApplicable", GetShortValue(rsMain.Rows(0).Item("IsTaxApplicable")), "Old IsTaxApplicable : " & GetShortValue(rsMain.Rows(0).Item("IsTaxApplicable")), IsTaxApplicable, "New IsTaxApplicable: " & IsTaxApplicable, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            ' Text fields are compared trimmed, and & "" turns Nothing into "". A stored DBNull,
            ' whose ToString is "", therefore does not count as a change from an empty property.
            If (rsMain.Rows(0).Item("VATPatternNo").ToString.Trim <> (TaxPatternNo & "").Trim) Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "VATPatternNo", rsMain.Rows(0).Item("VATPatternNo").ToString.Trim, "Old VATPatternNo : " & rsMain.Rows(0).Item("VATPatternNo").ToString.Trim, (TaxPatternNo & "").Trim, "New VATPatternNo: " & (TaxPatternNo & "").Trim, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If (rsMain.Rows(0).Item("Clause").ToString.Trim <> (Clause & "").Trim) Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "Clause", rsMain.Rows(0).Item("Clause").ToString.Trim, "Old Clause : " & rsMain.Rows(0).Item("Clause").ToString.Trim, (Clause & "").Trim, "New Clause: " & (Clause & "").Trim, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If


            If GetDoubleValue(rsMain.Rows(0).Item("AcNoForCredit")) <> AcNoForCredit Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "AcNoForCredit", GetDoubleValue(rsMain.Rows(0).Item("AcNoForCredit")), "Old AcNoForCredit : " & GetDoubleValue(rsMain.Rows(0).Item("AcNoForCredit")), AcNoForCredit, "New AcNoForCredit: " & AcNoForCredit, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0).Item("Operator")) <> OperatorID Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "Operator", GetIntegerValue(rsMain.Rows(0).Item("Operator")), "Old Operator : " & GetIntegerValue(rsMain.Rows(0).Item("Operator")), OperatorID, "New Operator: " & OperatorID, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0).Item("IsAuthorised")) <> IsAuthorised Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "IsAuthorised", GetShortValue(rsMain.Rows(0).Item("IsAuthorised")), "Old IsAuthorised : " & GetShortValue(rsMain.Rows(0).Item("IsAuthorised")), IsAuthorised, "New IsAuthorised: " & IsAuthorised, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0).Item("AuthoriseNode")) <> AuthoriseNode Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "AuthoriseNode", GetIntegerValue(rsMain.Rows(0).Item("AuthoriseNode")), "Old AuthoriseNode : " & GetIntegerValue(rsMain.Rows(0).Item("AuthoriseNode")), AuthoriseNode, "New AuthoriseNode: " & AuthoriseNode, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            ' The stored Status is checked against the property after PassReject has changed it,
            ' which is how pass and reject decisions reach the history.
            If GetShortValue(rsMain.Rows(0).Item("Status")) <> Status Then
                bDataChanged = True
                objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "VATGLPLMaster", "Status", GetShortValue(rsMain.Rows(0).Item("Status")), "Old Status : " & GetShortValue(rsMain.Rows(0).Item("Status")), Status, "New Status: " & Status, GlPlAcNo, 0, mWorkingDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            rsTemp = Nothing
        Catch exp As Exception
            Throw LANVOVEXError(exp, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
