' Keeps branch-grade, account-type charge settings and records each edit in change history, using
' the dBrGradeAcTypeCharges data class for all reads and saves. A single-row path loads a row into
' rsMain, copies its columns into the properties with FillProperties, writes them back with
' FillRs, and saves through InsertUpdateRecord; PassReject runs that path to authorise or reject
' one row. A bulk path, InsertUpdateCharges, saves a whole caller table and logs deletions, edits
' and new rows; CopyCharges uses it to copy one account type's charges onto others. rsMain,
' rsDetail, iBatchID, LastCorrectionOpr and CorrectedNode are shared between these paths, so one
' instance carries state from call to call. GetRecord must run before an update, because FillRs
' writes into row 0 of rsMain.
#Region "Imports"

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

#End Region

''' <summary>
''' Each instance holds one charge row in its properties, while most public lookups simply forward
''' to a new data-class instance and return its table or flag.
''' </summary>
Public Class bBrGradeAcTypeCharges
    Inherits BusinessCommon

#Region "Declarations"

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every Catch block, so a wrapped exception
    ''' carries both labels.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBrGradeAcTypeCharges"

    'Global variables
    Private mvarBranchGrade As String
    ''' <summary>
    ''' Account types are Int16 here, while several public lookups take Int32 and pass them through
    ''' unchanged.
    ''' </summary>
    Private mvarAcType As Int16
    Private mvarChargesNo As Int16
    Private mvarDefPatternNo As Int32
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value when the column is null; FillProperties keeps the
    ''' null rather than turning it into a date.
    ''' </summary>
    Private mvarLastApplDate As Object
    Private mvarAppliedUpToDt As Object
    Private mvarFrequency As Int16
    ''' <summary>
    ''' A Double, so a value of 0.0 is treated as empty by FillRs and written back as DBNull.
    ''' </summary>
    Private mvarPLAcNo As Double
    Private mvarAppliedChgs(,) As Object
    Private mvarSupervisor As Int32
    Private mvarOperator As Int32
    ''' <summary>
    ''' PassReject sets this to 1 for both a pass and a reject; the outcome is told apart by
    ''' mvarStatus.
    ''' </summary>
    Private mvarIsAuthorised As Byte
    ''' <summary>
    ''' FillProperties loads 0 here when the column is null, and FillRs turns 0 back into DBNull, so
    ''' the round trip keeps a null column null.
    ''' </summary>
    Private mvarAuthorisationDate As Object
    ''' <summary>
    ''' PassReject writes 1 for a pass and 9 for a reject.
    ''' </summary>
    Private mvarStatus As Byte

    'Global module level variables
    Private rsMain As DataTable
    ''' <summary>
    ''' Each row here becomes an extra new row in rsMain during InsertUpdateRecord, taking its grade
    ''' and account type from this object's properties.
    ''' </summary>
    Private rsDetail As DataTable
    ''' <summary>
    ''' IsValid appends to this with a "|" separator so several messages can pile up, while
    ''' CopyCharges overwrites it with its own message.
    ''' </summary>
    Public ErrorStr As String

    'Define For History Related Stuff
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Change-history batch number. It is fetched from GetCorrectionBatchID only while it is 0 and
    ''' then reused, so every history entry written by one instance shares a batch unless the caller
    ''' resets or presets it.
    ''' </summary>
    Public iBatchID As Int32
    ''' <summary>
    ''' Passed as both operator arguments of every history entry, and stamped by CopyRecords into
    ''' the Operator and Supervisor columns of copied rows.
    ''' </summary>
    Public LastCorrectionOpr As Int32
    ''' <summary>
    ''' Passed unchanged into every change-history entry this class writes.
    ''' </summary>
    Public CorrectedNode As Int32

#End Region

#Region "Properties"

    Public Property BranchGrade() As String
        Get
            BranchGrade = mvarBranchGrade
        End Get
        Set(ByVal Value As String)
            mvarBranchGrade = Value
        End Set
    End Property

    Public Property AcType() As Int16
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Int16)
            mvarAcType = Value
        End Set
    End Property

    Public Property ChargesNo() As Int16
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(ByVal Value As Int16)
            mvarChargesNo = Value
        End Set
    End Property

    Public Property DefPatternNo() As Int32
        Get
            DefPatternNo = mvarDefPatternNo
        End Get
        Set(ByVal Value As Int32)
            mvarDefPatternNo = Value
        End Set
    End Property

    Public Property LastApplDate() As Object
        Get
            LastApplDate = mvarLastApplDate
        End Get
        Set(ByVal Value As Object)
            mvarLastApplDate = Value
        End Set
    End Property

    Public Property AppliedUpToDt() As Object
        Get
            AppliedUpToDt = mvarAppliedUpToDt
        End Get
        Set(ByVal Value As Object)
            mvarAppliedUpToDt = Value
        End Set
    End Property

    Public Property Frequency() As Int16
        Get
            Frequency = mvarFrequency
        End Get
        Set(ByVal Value As Int16)
            mvarFrequency = Value
        End Set
    End Property

    Public Property PLAcNo() As Double
        Get
            PLAcNo = mvarPLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarPLAcNo = Value
        End Set
    End Property

    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Named Operator1 but bound to the "Operator" column by FillProperties, FillRs and
    ''' RecordChanges.
    ''' </summary>
    Public Property Operator1() As Int32
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal Value As Int32)
            mvarOperator = Value
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Byte)
            mvarIsAuthorised = Value
        End Set
    End Property

    Public Property AuthorisationDate() As Object
        Get
            AuthorisationDate = mvarAuthorisationDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthorisationDate = Value
        End Set
    End Property

    Public Property Status() As Byte
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Byte)
            mvarStatus = Value
        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Copies the first row of rsMain into the properties, so rsMain must hold at least one row or
    ''' the row access throws and the error is wrapped. Null text becomes "", null numbers become 0,
    ''' and the two applied dates keep DBNull.Value. IIf evaluates both branches, which is harmless
    ''' here because both only read the same cell.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BranchGrade = IIf(IsDBNull(.Rows(0).Item("BranchGrade")), "", .Rows(0).Item("BranchGrade"))
                AcType = IIf(IsDBNull(.Rows(0).Item("AcType")), 0, .Rows(0).Item("AcType"))
                ChargesNo = IIf(IsDBNull(.Rows(0).Item("ChargesNo")), 0, .Rows(0).Item("ChargesNo"))
                ' The stored column is read as "PatternNo" and kept in DefPatternNo.
                DefPatternNo = IIf(IsDBNull(.Rows(0).Item("PatternNo")), 0, .Rows(0).Item("PatternNo"))
                LastApplDate = IIf(IsDBNull(.Rows(0).Item("LastApplDate")), DBNull.Value, .Rows(0).Item("LastApplDate"))
                AppliedUpToDt = IIf(IsDBNull(.Rows(0).Item("AppliedUpToDt")), DBNull.Value, .Rows(0).Item("AppliedUpToDt"))
                Frequency = IIf(IsDBNull(.Rows(0).Item("Frequency")), 0, .Rows(0).Item("Frequency"))
                ' DataTable column lookup ignores case when no two columns differ only by case, so
                ' "PlAcNo" and "PLAcNo" name the same column.
                PLAcNo = IIf(IsDBNull(.Rows(0).Item("PlAcNo")), 0, .Rows(0).Item("PLAcNo"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Operator1 = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                IsAuthorised = IIf(IsDBNull(.Rows(0).Item("IsAuthorised")), 0, .Rows(0).Item("IsAuthorised"))
                ' Unlike the two applied dates, a null authorisation date becomes 0 here rather
                ' than DBNull.
                AuthorisationDate = IIf(IsDBNull(.Rows(0).Item("AuthorisationDate")), 0, .Rows(0).Item("AuthorisationDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into the first row of rsMain, storing
    ''' DBNull wherever a number is 0 or the grade is "". For example, Frequency 0 is stored as
    ''' null, while Frequency 3 is stored as 3. The caller must have loaded rsMain first.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchGrade") = IIf(BranchGrade = "", DBNull.Value, BranchGrade)
                .Rows(0).Item("AcType") = IIf(AcType = 0, DBNull.Value, AcType)
                .Rows(0).Item("ChargesNo") = IIf(ChargesNo = 0, DBNull.Value, ChargesNo)
                .Rows(0).Item("DefPatternNo") = IIf(DefPatternNo = 0, DBNull.Value, DefPatternNo)
                ' The two applied dates are written as they stand, DBNull included, with no zero
                ' check.
                .Rows(0).Item("LastApplDate") = LastApplDate
                .Rows(0).Item("AppliedUpToDt") = AppliedUpToDt
                .Rows(0).Item("Frequency") = IIf(Frequency = 0, DBNull.Value, Frequency)
                .Rows(0).Item("PLAcNo") = IIf(PLAcNo = 0.0, DBNull.Value, PLAcNo)
                .Rows(0).Item("supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("operator") = IIf(Operator1 = 0, DBNull.Value, Operator1)
                .Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
                .Rows(0).Item("AuthorisationDate") = IIf(AuthorisationDate = 0, DBNull.Value, AuthorisationDate)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub SaveAll()
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Replaces rsMain with the data class's result for the three keys and fills the properties
    ''' from its first row. The result is True only when at least one row came back; otherwise the
    ''' function keeps its default False, the properties keep their old values and rsMain is left
    ''' holding the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBrGradeId As Int16, ByVal pAcType As Int16, ByVal pChargesNo As Int16) As Boolean
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            rsMain = dBrGrAcTypeChgs.GetRecord(pBrGradeId, pAcType, pChargesNo)
            ' The row count is converted to Boolean, so any count other than zero counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord, keyed on grade and account type only; when several rows match, the
    ''' properties come from the first one.
    ''' </summary>
    Public Function GetRecordForBrGradeAcType(ByVal pBrGradeId As Int16, ByVal pAcType As Int16) As Boolean
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            rsMain = dBrGrAcTypeChgs.GetRecordForBrGradeAcType(pBrGradeId, pAcType)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordForBrGradeAcType = True
            Else
                dBrGrAcTypeChgs = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForBrGradeAcType", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In Update mode, the loaded row is first written back and saved. The mode then switches to
    ''' Insert, so both modes go on to rebuild rsMain, append a row for each rsDetail row and save
    ''' again. UpdateMode is ByRef, so a caller's variable ends up set to Insert after an update.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        'Type safe not applied here
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Dim drNewRow As DataRow
        Dim iItem As Int16
        Dim ret As Boolean
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            ' FillRs writes into rsMain row 0, so GetRecord must have loaded a row before an
            ' update is asked for.
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                'Used for Insert/Update
                FillRs()
                ' The result of this first save is kept in ret and is returned when rsMain later
                ' turns out empty.
                ret = dBrGrAcTypeChgs.InsertUpdateRecord(rsMain)
                ' Changing the mode here is what lets the Insert block below run after an update
                ' as well.
                UpdateMode = EnumClass.DataUpdateEnum.Insert
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' rsMain is replaced by whatever the data class returns for keys 999, 999, 999,
                ' and the detail rows below are appended to that table.
                rsMain = dBrGrAcTypeChgs.GetRecord(999, 999, 999)
            End If

            If Not rsMain Is Nothing And UpdateMode = EnumClass.DataUpdateEnum.Update Then
                RecordChanges()
            End If

            'code added for insertion in rsdetail in maain table starts here    
            ' rsDetail is set only by LetAppliedChargesNo; PassReject sets none.
            For iItem = 0 To (If(rsDetail Is Nothing, 0, rsDetail.Rows.Count) - 1)
                ' The row is added to the table first and filled afterwards; for example, three
                ' detail rows add three new rows, each carrying this object's BranchGrade and
                ' AcType.
                drNewRow = rsMain.NewRow()
                rsMain.Rows.Add(drNewRow)

                drNewRow("BranchGrade") = BranchGrade
                drNewRow("AcType") = AcType
                ' Charge, pattern, frequency, profit-and-loss account and currency come from the
                ' detail row, not from the properties.
                drNewRow("ChargesNo") = rsDetail.Rows(iItem).Item("ChargesNo")
                drNewRow("PatternNo") = rsDetail.Rows(iItem).Item("PatternNo")
                drNewRow("Frequency") = rsDetail.Rows(iItem).Item("Frequency")
                drNewRow("PLAcNo") = rsDetail.Rows(iItem).Item("PLAcNo")
                drNewRow("CurrencyCode") = rsDetail.Rows(iItem).Item("CurrencyCode")
            Next
            'code added ends here                     

            If rsMain.Rows.Count > 0 Then
                ' Saves every row in rsMain, both the rows returned by the lookup and the appended
                ' detail rows.
                ret = dBrGrAcTypeChgs.InsertUpdateRecord(rsMain)
                Return ret
            Else
                ' With nothing more to save, an update returns its own save's result and an insert
                ' reports failure.
                Return ret
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks only BranchGrade. OrElse stops at IsNullOrEmpty, so Nothing or "" fails before the
    ''' numeric test, and comparing the text with 0 converts it to a number, so "0" fails as well.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If IsDBNull(BranchGrade) OrElse String.IsNullOrEmpty(BranchGrade) OrElse BranchGrade = 0 Then
                ' The message is added to any text already in ErrorStr rather than replacing it.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0116") & "|" 'GetBusinessMessage
                IsValid = False
                Exit Function
            End If
            IsValid = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Stores a reference to the caller's table without copying it, so changes the caller makes
    ''' before InsertUpdateRecord still reach the saved rows. It must run before InsertUpdateRecord
    ''' for the detail rows to be added.
    ''' </summary>
    Public Function LetAppliedChargesNo(ByVal dtDetail As DataTable)
        Try
            rsDetail = dtDetail
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LetAppliedChargesNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pure pass-through to the data class; rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetAppliedChargesNo(ByVal pBrGradeId As Int32, ByVal pAcTypeId As Int32, ByVal pCurrencyCode As String) As DataTable
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            Return dBrGrAcTypeChgs.GetChosenChargesForBrGrAcType(pBrGradeId, pAcTypeId, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAppliedChargesNo", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    Public Function GetChargesForBrGrAcType(ByVal pBrGradeId As Int32, ByVal pAcTypeId As Int32, ByVal pCurrencyCode As String) As DataTable
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            Return dBrGrAcTypeChgs.GetChargesForBrGrAcType(pBrGradeId, pAcTypeId, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesForBrGrAcType", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks through the chosen charges for the grade, account type and currency, and returns True
    ''' at the first row whose "ChargeNo" equals pChargesId. An empty table returns False at once,
    ''' and a table with no match falls out of the loop with the default False.
    ''' </summary>
    Public Function IsChargeApplicableForBrAcType(ByVal pBrGradeId As Int32, ByVal pAcTypeId As Int32, ByVal pChargesId As Int32, ByVal pCurrencyCode As String) As Boolean
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Dim dtDatetable As DataTable
        Dim drDatarow As DataRow
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            dtDatetable = dBrGrAcTypeChgs.GetChosenChargesForBrGrAcType(pBrGradeId, pAcTypeId, pCurrencyCode)
            If dtDatetable.Rows.Count = 0 Then
                Return False
            Else
                For Each drDatarow In dtDatetable.Rows
                    ' The column is read as "ChargeNo", which differs from the "ChargesNo" used
                    ' elsewhere in this class.
                    If drDatarow("ChargeNo") = pChargesId Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsChargeApplicableForBrAcType", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account check to the data class and returns its answer unchanged.
    ''' </summary>
    Public Function IsValidAcNo(ByVal pAcType As Int32, ByVal pAcNo As Double, ByVal pCurrencyCode As String) As Boolean
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            Return dBrGrAcTypeChgs.IsValidAcNo(pAcType, pAcNo, pCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAcNo", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the row, marks it authorised by pnSpr, sets Status to 1 for a pass or 9 for a reject,
    ''' and saves it through InsertUpdateRecord in Update mode. It returns False if the row is
    ''' missing, if the enum is neither Pass nor Reject, or if the save reports failure. After the
    ''' call, rsMain and the properties hold whatever InsertUpdateRecord left, not the row that was
    ''' loaded.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Int32, ByVal pBrGradeId As Int16, ByVal pAcType As Int16, ByVal pnChargesNo As Int16, ByVal pntPassReject As EnumClass.TransactionPassRejectEnum) As Boolean
        Dim dtBusinessDate As Object
        Try
            dtBusinessDate = gWorkingDateOfHO()
            If GetRecord(pBrGradeId, pAcType, pnChargesNo) Then
                IsAuthorised = 1
                Supervisor = pnSpr
                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Status = 1
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = True Then
                        PassReject = True
                    End If
                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    Status = 9
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = True Then
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        Finally
           
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's pattern list unchanged.
    ''' </summary>
    Public Function GetListForPatternNos() As DataTable
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            Return dBrGrAcTypeChgs.GetListForPatternNos()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNos", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copying is done entirely by the data class; unlike CopyCharges, this path writes no change
    ''' history here.
    ''' </summary>
    Public Function CopyEntries(ByVal pFromBrGrade As Int16, ByVal pToBrGrade As Int16, ByVal pFromCurrencyCode As String, ByVal pToCurrencyCode As String, ByVal pFromAcType As Int16, ByVal pToAcType As Int16) As Boolean
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            Return dBrGrAcTypeChgs.CopyEntries(pFromBrGrade, pToBrGrade, pFromCurrencyCode, pToCurrencyCode, pFromAcType, pToAcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CopyEntries", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the cancel to the data class for the target grade and account type.
    ''' </summary>
    Public Function CancelCopyEntries(ByVal pToBrGrade As Int16, ByVal pToAcType As Int16) As Boolean
        Dim dBrGrAcTypeChgs As dBrGradeAcTypeCharges
        Try
            dBrGrAcTypeChgs = New dBrGradeAcTypeCharges
            Return dBrGrAcTypeChgs.CancelCopyEntries(pToBrGrade, pToAcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CancelCopyEntries", gModuleName)
        Finally
            dBrGrAcTypeChgs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Finds the account's type and its branch's grade, then loads the charge row for those keys
    ''' and returns its profit-and-loss account, or 0 when no row matches. If the account or branch
    ''' is not found, the type or grade stays 0 and the lookup runs with 0. As a side effect, rsMain
    ''' and all properties are replaced by GetRecord.
    ''' </summary>
    Public Function GetPlAcForAcNoandChargeNo(ByVal pAcNo As Double, ByVal pChargesNo As Int16) As Double
        Dim dAc As bAccounts
        Dim bBrMaster As bBranchMaster
        Dim pAcType As Int16
        Dim pBrGradeId As Int16
        Try
            dAc = New bAccounts
            bBrMaster = New bBranchMaster

            With dAc
                ' The branch is looked up only when the account record is found, since the branch
                ' code comes from it.
                If .GetRecord(pAcNo, Nothing, 0, 0.0F, True, True) Then
                    pAcType = dAc.AcType
                    If bBrMaster.GetRecord(dAc.BranchCode) Then
                        ' The grade is held as text; Val turns "12" into 12 and text with no
                        ' leading digits into 0, and the result is narrowed to Int16.
                        pBrGradeId = Val(bBrMaster.BranchGrade)
                    End If
                End If
            End With

            If GetRecord(pBrGradeId, pAcType, pChargesNo) Then
                GetPlAcForAcNoandChargeNo = PLAcNo
            Else
                GetPlAcForAcNoandChargeNo = 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPlAcForAcNoandChargeNo", gModuleName)
        Finally
            dAc = Nothing
            bBrMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves a caller's table of charge rows and writes change history for each deleted, edited and
    ''' new row. Deletions are logged before the save, edits are compared with the stored row before
    ''' the save, and new rows are logged after the save. This shares iBatchID with the other
    ''' history writers on this instance.
    ''' </summary>
    Public Function InsertUpdateCharges(ByVal dt As DataTable) As Boolean
        Dim dSBranchMast As DataTable
        Dim dbChgs As New dBrGradeAcTypeCharges

        Dim bProduct As bAccountType
        Dim dr As DataRow
        Dim dcNewCol As DataColumn
        Dim changeHistory As bChangeHistory
        Dim strValue As String
        Dim currentDate As DateTime
        Dim i As Integer

        Try
            currentDate = FetchWorkingDate(9999)
            If dt.Rows.Count > 0 Then

                ' New rows are flagged in an extra column so they can still be found after the
                ' save, when their RowState may no longer be Added.
                If Not (dt.Columns.Contains("IsNewRow")) Then
                    dt.Columns.Add(New DataColumn("IsNewRow", GetType(String)))
                End If

                For Each dr In dt.Rows
                    If dr.RowState <> DataRowState.Added Then
                        ' A deleted row's values cannot be read, so RejectChanges restores them
                        ' for the history entry and Delete marks the row again so the save still
                        ' removes it. Because the row is not newly added, Delete only marks it,
                        ' and dt.Rows keeps its count during the For Each.
                        If dr.RowState = DataRowState.Deleted Then
                            dr.RejectChanges()
                            If changeHistory Is Nothing Then
                                changeHistory = New bChangeHistory
                            End If
                            If iBatchID = 0 Then
                                iBatchID = GetCorrectionBatchID()
                            End If

                            ' The deletion entry uses the row's Auto value as both the key and the
                            ' old value, and joins the key parts with "-", for example "2-5-3-41".
                            changeHistory.AddChanges(9999, iBatchID, "BrGradeAcTypeCharges", "Auto", dr("Auto"), "Old Auto : " & dr("Auto"), 0, "Record Deleted : " & dr("BranchGrade") & "-" & dr("AcType") & "-" & dr("ChargesNo") & "-" & dr("Auto"), BranchGrade, 0, currentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, 0, GetIntegerValue(dr("Auto")), 0, Nothing)
                            dr.Delete()
                        Else

                            ' The stored copy of the row is loaded by its Auto value and copied
                            ' into the properties, so RecordChanges can compare the caller's row
                            ' against what is saved. Unchanged rows also take this path and write
                            ' entries only where values differ.
                            rsMain = dbChgs.GetRecordByAuto(GetIntegerValue(dr("Auto")))
                            FillProperties()
                            RecordChanges(dr)
                        End If
                    Else
                        dr.Item("IsNewRow") = "1"
                    End If
                Next

            End If
            ' The save's result is what the function returns; an empty table skips the loop above
            ' but is still passed to the save.
            InsertUpdateCharges = dbChgs.InsertUpdateRecord(dt)
            For Each dr In dt.Rows
                ' Rows added before the flag column existed, or never flagged, give "" here,
                ' because ToString of DBNull is empty, so they are skipped.
                If dr.Item("IsNewRow").ToString = "1" Then
                    If iBatchID = 0 Then
                        iBatchID = GetCorrectionBatchID()
                    End If
                    ' Runs after the save so that the entry records each new row's Auto value as
                    ' it stands once saved; it runs whether or not the save reported success.
                    ADDChangeHistory(9999, "BrGradeAcTypeCharges", "BranchGrade", dr("BranchGrade"), "New Br Grade Ac Type" & dr("BranchGrade") & "-" & dr("AcType") & "-" & dr("ChargesNo") & "-" & dr("Auto"), dr("AcType"), dr("BranchGrade"), LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, dr("ChargesNo"), GetIntegerValue(dr("Auto")), Nothing, Nothing, iBatchID)
                End If
            Next
           
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateCharges", gModuleName)
        End Try
    End Function

    Public Function GetRecordByGradeAcTypeCurrency(ByVal pBrGradeId As Int32 _
                                         , ByVal pAcType As Int32, ByVal CurrencyCode As String) As DataTable
        Dim dbChgs As dBrGradeAcTypeCharges
        Try
            dbChgs = New dBrGradeAcTypeCharges
            Return dbChgs.GetRecordByGradeAcTypeCurrency(pBrGradeId, pAcType, CurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateCharges", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the three-key GetRecord, this overload takes a currency and returns the table
    ''' directly, leaving rsMain and the properties untouched.
    ''' </summary>
    Public Function GetRecord(ByVal pBrGradeId As Int32, ByVal pAcType As Int32, ByVal CurrenctCode As String, ByVal ChargesNo As Int32) As DataTable
        Dim dbChgs As dBrGradeAcTypeCharges
        Try
            dbChgs = New dBrGradeAcTypeCharges
            Return dbChgs.GetRecord(pBrGradeId, pAcType, CurrenctCode, ChargesNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecordByGradeCurrency(ByVal pBrGradeId As Int32 _
                                          , ByVal CurrenctCode As String) As DataTable
        Dim dbChgs As dBrGradeAcTypeCharges
        Try
            dbChgs = New dBrGradeAcTypeCharges
            Return dbChgs.GetRecordByGradeCurrency(pBrGradeId, CurrenctCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByGradeCurrency", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Copies every charge of one account type onto each destination type within one grade and
    ''' currency, then saves and logs through InsertUpdateCharges. Empty or invalid input and a
    ''' source with no charges both return True, as there is nothing to copy.
    ''' </summary>
    Public Function CopyCharges(ByVal BranchGrade As Integer, ByVal CurrencyCode As String, ByVal SourceAccountType As Integer, ByVal DestinationAccountTypes As Integer()) As Boolean
        Dim dtSourceCharges As DataTable
        Dim dtDataTable As DataTable
        Dim i As Integer

        CopyCharges = False
        Try

            ' The tests use OrElse after the first Or, so CurrencyCode.Trim runs only once
            ' IsNullOrEmpty has passed.
            If BranchGrade <= 0 Or String.IsNullOrEmpty(CurrencyCode) OrElse CurrencyCode.Trim().Length = 0 OrElse SourceAccountType <= 0 OrElse DestinationAccountTypes.Length = 0 Then Return True
            dtSourceCharges = GetRecordByGradeAcTypeCurrency(BranchGrade, SourceAccountType, CurrencyCode)

            If IsNothing(dtSourceCharges) OrElse dtSourceCharges.Rows.Count = 0 Then
                If Not dtSourceCharges Is Nothing Then
                    dtSourceCharges.Dispose()
                    dtSourceCharges = Nothing
                End If
                Return True
            End If

            ' Loads every row for the grade and currency across all account types, so CopyRecords
            ' can find an existing destination row and update it instead of adding a duplicate.
            dtDataTable = GetRecordByGradeCurrency(BranchGrade, CurrencyCode)

            ' For example, source type 5 with charges 1 and 2 copied to types 7 and 8, where type
            ' 7 already has charge 1: one row is updated and three are added.
            For i = 0 To DestinationAccountTypes.Length - 1
                CopyRecords(dtSourceCharges, dtDataTable, DestinationAccountTypes(i))
            Next
            CopyCharges = InsertUpdateCharges(dtDataTable)

            If Not CopyCharges Then
                ' Replaces any earlier text in ErrorStr rather than appending to it.
                ErrorStr = "Some error has occured while copying records."
            End If
            ' The tables are disposed only on this normal path; an exception skips straight to the
            ' Catch.
            dtDataTable.Dispose()
            dtDataTable = Nothing

            dtSourceCharges.Dispose()
            dtSourceCharges = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CopyCharges", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Each source row is written into the matching destination row for the target type and charge,
    ''' or into a new row when none matches. Rows that already existed become Modified and new rows
    ''' become Added, which is how InsertUpdateCharges later tells edits from inserts.
    ''' </summary>
    Private Sub CopyRecords(ByVal dtSource As DataTable, ByVal dtDestination As DataTable, ByVal CopyToAcType As Integer)
        Dim drDestinations() As DataRow
        Dim drDestination As DataRow
        Dim drSource As DataRow
        For Each drSource In dtSource.Rows
            ' The filter is built as text, for example "ACType=7 And ChargesNo=2". Select leaves
            ' out deleted rows by default, and only the first match is used.
            drDestinations = dtDestination.Select("ACType=" & CopyToAcType & " And ChargesNo=" & drSource("ChargesNo"))
            If drDestinations.Length = 0 Then
                drDestination = dtDestination.NewRow()
            Else
                drDestination = drDestinations(0)
            End If

            drDestination("BranchGrade") = drSource("BranchGrade")
            drDestination("AcType") = (CopyToAcType)
            drDestination("CurrencyCode") = drSource("CurrencyCode")
            drDestination("ChargesNo") = drSource("ChargesNo")
            drDestination("PatternNo") = drSource("PatternNo")
            drDestination("frequency") = drSource("frequency")
            drDestination("PLAcNo") = drSource("PLAcNo")
            ' Copied rows are stamped as already authorised by LastCorrectionOpr, who is set as
            ' both operator and supervisor.
            drDestination("Operator") = LastCorrectionOpr
            drDestination("Supervisor") = LastCorrectionOpr
            drDestination("IsAuthorised") = 1
            ' Takes the machine's current date and time, not the working date used for history
            ' entries.
            drDestination("AuthorisationDate") = DateAndTime.Now
            ' A new row is added only after all its columns are set; an existing row was already
            ' changed in place.
            If drDestinations.Length = 0 Then
                dtDestination.Rows.Add(drDestination)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares a row's values, either the given row or rsMain row 0, with the current properties
    ''' field by field, and writes one history entry for each difference through a single
    ''' bChangeHistory instance. For example, a row Frequency of 1 against a property of 3 gives one
    ''' "Frequency" entry with 1 and 3. All entries share iBatchID and use change serial 1.
    ''' </summary>
    Private Sub RecordChanges(Optional ByVal dr As DataRow = Nothing)
        Dim CurrentDate As Object
        Dim l_BranchGrade As String
        Dim l_AcType As Int16
        Dim l_ChargesNo As Int16
        Dim l_DefPatternNo As Int16
        Dim l_Supervisor As Int32
        Dim l_Operator As Int32
        Dim l_IsAuthorised As Byte
        Dim l_AuthorisationDate As Object
        Dim l_Status As Byte
        ' Every entry from this method is written with module id 0.
        Dim intModuleID As Int16 = 0
        Dim intNodeNumber As Int16
        Dim l_Frequency As Int16
        Dim l_PLAcNo As Double

        Dim lngErrorCode As Long
        Dim nChangeSerial As Int16
        Dim last_LastApplDate As Object
        Dim last_AppliedUpToDt As Object
        Try
            ' The same node number 9999 is used for the working-date lookup and for every entry
            ' below.
            intNodeNumber = 9999
            nChangeSerial = 1
            CurrentDate = FetchWorkingDate(intNodeNumber)

            If iBatchID = 0 Then
                iBatchID = GetCorrectionBatchID()
            End If

            ' Callers that pass no row, such as InsertUpdateRecord, compare against the loaded row
            ' in rsMain.
            If dr Is Nothing Then
                dr = rsMain.Rows(0)
            End If

            ' Nulls are read the same way FillProperties reads them, so an unchanged null compares
            ' equal to the property it produced.
            l_BranchGrade = IIf(IsDBNull(dr("BranchGrade")), "", dr("BranchGrade"))
            l_AcType = IIf(IsDBNull(dr("AcType")), 0, dr("AcType"))
            l_ChargesNo = IIf(IsDBNull(dr("ChargesNo")), 0, dr("ChargesNo"))
            l_DefPatternNo = IIf(IsDBNull(dr("PatternNo")), 0, dr("PatternNo"))
            last_LastApplDate = IIf(IsDBNull(dr("LastApplDate")), DBNull.Value, dr("LastApplDate"))
            last_AppliedUpToDt = IIf(IsDBNull(dr("AppliedUpToDt")), DBNull.Value, dr("AppliedUpToDt"))
            l_Frequency = IIf(IsDBNull(dr("Frequency")), 0, dr("Frequency"))
            l_PLAcNo = IIf(IsDBNull(dr("PlAcNo")), 0, dr("PLAcNo"))
            l_Supervisor = IIf(IsDBNull(dr("Supervisor")), 0, dr("Supervisor"))
            l_Operator = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))
            l_IsAuthorised = IIf(IsDBNull(dr("IsAuthorised")), 0, dr("IsAuthorised"))
            l_AuthorisationDate = IIf(IsDBNull(dr("AuthorisationDate")), 0, dr("AuthorisationDate"))
            l_Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))

            With New bChangeHistory
               
                'BranchGrade
                If l_BranchGrade <> BranchGrade Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "BranchGrade", l_BranchGrade, "Old BranchGrade : " & l_BranchGrade, BranchGrade, "New BranchGrade : " & BranchGrade, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'AcType
                If l_AcType <> AcType Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "AcType", l_AcType, "Old AcType : " & l_AcType, AcType, "New AcType : " & AcType, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'ChargesNo
                If l_ChargesNo <> ChargesNo Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "ChargesNo", l_ChargesNo, "Old ChargesNo : " & l_ChargesNo, ChargesNo, "New ChargesNo : " & ChargesNo, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'DefPatternNo
                If l_DefPatternNo <> DefPatternNo Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "DefPatternNo", l_DefPatternNo, "Old DefPatternNo : " & l_DefPatternNo, DefPatternNo, "New DefPatternNo : " & DefPatternNo, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'LastApplDate
                If Not IsDateNull(last_LastApplDate) AndAlso Not IsDateNull(LastApplDate) AndAlso last_LastApplDate <> LastApplDate Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "LastApplDate", last_LastApplDate, "Old LastApplDate : " & last_LastApplDate, LastApplDate, "New LastApplDate : " & LastApplDate, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'AppliedUpToDt
                If Not IsDateNull(last_AppliedUpToDt) AndAlso Not IsDateNull(AppliedUpToDt) AndAlso last_AppliedUpToDt <> AppliedUpToDt Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "AppliedUpToDt", last_AppliedUpToDt, "Old AppliedUpToDt : " & last_AppliedUpToDt, AppliedUpToDt, "New AppliedUpToDt : " & AppliedUpToDt, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'Frequency
                If l_Frequency <> Frequency Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "Frequency", l_Frequency, "Old Frequency : " & l_Frequency, Frequency, "New Frequency : " & Frequency, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'PLAcNo
                If l_PLAcNo <> PLAcNo Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "PLAcNo", l_PLAcNo, "Old PLAcNo : " & l_PLAcNo, PLAcNo, "New PLAcNo : " & PLAcNo, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'Supervisor
                If l_Supervisor <> Supervisor Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "Supervisor", l_Supervisor, "Old Supervisor : " & l_Supervisor, Supervisor, "New Supervisor : " & Supervisor, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'Operator
                If l_Operator <> Operator1 Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "Operator", l_Operator, "Old Operator : " & l_Operator, Operator1, "New Operator : " & Operator1, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'IsAuthorised
                If l_IsAuthorised <> IsAuthorised Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "IsAuthorised", l_IsAuthorised, "Old IsAuthorised : " & l_IsAuthorised, IsAuthorised, "New IsAuthorised : " & IsAuthorised, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'AuthorisationDate
                If Not IsDateNull(l_AuthorisationDate) AndAlso Not IsDateNull(AuthorisationDate) AndAlso l_AuthorisationDate <> AuthorisationDate Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "AuthorisationDate", l_AuthorisationDate, "Old AuthorisationDate : " & l_AuthorisationDate, AuthorisationDate, "New AuthorisationDate : " & AuthorisationDate, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

                'Status
                If l_Status <> Status Then
                    bDataChanged = True
                    .AddChanges(intNodeNumber, iBatchID, "BrGradeAcTypeCharges", "Status", l_Status, "Old Status : " & l_Status, Status, "New Status : " & Status, BranchGrade, 0, CurrentDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, AcType, intModuleID, GetIntegerValue(dr("Auto")), Val(CStr(nChangeSerial)), Nothing)
                End If

            End With
            

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Each call takes the next number from the change-history batch series, which is why callers
    ''' store the result in iBatchID and call again only while it is 0.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Int32
        Dim runningNum As New bRunningNumbers
        Try
            GetCorrectionBatchID = runningNum.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function

#End Region

End Class
