' Business-layer wrapper for one collection-agent master record, whose properties mirror the table
' columns while a one-row DataTable (rsMain) carries the row to and from the data class
' dCMSCollAgentMast. GetRecord loads the row and FillProperties copies its columns into the
' properties; InsertUpdateRecord writes them back through FillRs and hands the table to the data
' layer. On an update of an unauthorised row, RecordChanges first logs each changed field to the
' change history, comparing the still-old row against the new property values. Pass and Reject
' authorise a pending entry by editing the freshly loaded row directly and saving it, and Reject
' of a correction first restores old field values from the history batch via
' ReverseOldAgentValues. Data failures are rethrown through LANVOVEXError with the method name and
' gModuleName, while business refusals set strError and return False.
Imports System.Data
Imports VirEnums = Solroza.Banking.CBS.Enums.EnumClass
Imports VirData = Solroza.Banking.CBS.CBSData

Public Class bCMSCollAgentMast
    Inherits BusinessCommon

    ''' <summary>
    ''' This name is passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc." + NameOf(bCMSCollAgentMast)


#Region " Table Properties(Variables) Declaration "
    Private mvarCollectionAgentCode As Int32
    Private mvarCustomerNumber As Int32
    Private mvarCommissionCreditAcno As Double
    Private mvarCommissionCurrency As String
    Private mvarRemark As String
    ''' <summary>
    ''' Holds whatever the caller assigned; FillRs stores DBNull unless IsDate accepts it, so a
    ''' string such as "abc" is saved as a null date.
    ''' </summary>
    Private mvarOpenDate As Object
    Private mvarOperator As Int32
    Private mvarSupervisor As Int32
    Private mvarEntryNode As Int32
    Private mvarEntryTime As Object
    Private mvarAuthoTime As Object
    Private mvarAuthoNode As Int32
    Private mvarAuthorised As Int32
    Private mvarStatus As Int32
    Private mvarCorrectionOpr As Int32
    Private mvarCorrectionSpr As Int32
    ''' <summary>
    ''' Not read from or written to the row; it is only handed to the change history as each entry's
    ''' working date.
    ''' </summary>
    Private mvarWorkingDate As Object
    ''' <summary>
    ''' The single working row; every member that indexes Rows(0) needs a prior GetRecord (or an
    ''' Insert through InsertUpdateRecord) on this instance.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Message ending in "|" set by Pass and Reject when they return False; nothing here clears it
    ''' on success.
    ''' </summary>
    Public strError As String
#End Region

#Region " Table Properties(Public) Declaration "
    Public Property CollectionAgentCode() As Int32
        Get
            CollectionAgentCode = mvarCollectionAgentCode
        End Get
        Set(ByVal value As Int32)
            mvarCollectionAgentCode = value
        End Set
    End Property
    Public Property CustomerNumber() As Int32
        Get
            CustomerNumber = mvarCustomerNumber
        End Get
        Set(ByVal value As Int32)
            mvarCustomerNumber = value
        End Set
    End Property
    Public Property CommissionCreditAcno() As Double
        Get
            CommissionCreditAcno = mvarCommissionCreditAcno
        End Get
        Set(ByVal value As Double)
            mvarCommissionCreditAcno = value
        End Set
    End Property
    Public Property CommissionCurrency() As String
        Get
            CommissionCurrency = mvarCommissionCurrency
        End Get
        Set(ByVal value As String)
            mvarCommissionCurrency = value
        End Set
    End Property
    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal value As String)
            mvarRemark = value
        End Set
    End Property
    Public Property OpenDate() As Object
        Get
            OpenDate = mvarOpenDate
        End Get
        Set(ByVal value As Object)
            mvarOpenDate = value
        End Set
    End Property
    Public Property OperatorId() As Int32
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal value As Int32)
            mvarOperator = value
        End Set
    End Property
    Public Property Supervisor() As Int32
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Int32)
            mvarSupervisor = value
        End Set
    End Property
    Public Property EntryNode() As Int32
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Int32)
            mvarEntryNode = value
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal value As Object)
            mvarEntryTime = value
        End Set
    End Property
    Public Property AuthoTime() As Object
        Get
            AuthoTime = mvarAuthoTime
        End Get
        Set(ByVal value As Object)
            mvarAuthoTime = value
        End Set
    End Property
    Public Property AuthoNode() As Int32
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal value As Int32)
            mvarAuthoNode = value
        End Set
    End Property
    Public Property Authorised() As Int32
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Int32)
            mvarAuthorised = value
        End Set
    End Property
    Public Property Status() As Int32
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Int32)
            mvarStatus = value
        End Set
    End Property
    Public Property CorrectionOpr() As Int32
        Get
            CorrectionOpr = mvarCorrectionOpr
        End Get
        Set(ByVal value As Int32)
            mvarCorrectionOpr = value
        End Set
    End Property
    Public Property CorrectionSpr() As Int32
        Get
            CorrectionSpr = mvarCorrectionSpr
        End Get
        Set(ByVal value As Int32)
            mvarCorrectionSpr = value
        End Set
    End Property
    Public Property WorkingDate() As Object
        Get
            WorkingDate = mvarWorkingDate
        End Get
        Set(ByVal value As Object)
            mvarWorkingDate = value
        End Set
    End Property
#End Region

#Region " Fill table properties Method "
    ''' <summary>
    ''' Copies row 0 into the properties, mapping DBNull to 0 for numbers, "" for strings and
    ''' Nothing for dates, so a null CustomerNumber reads back as 0. The Operator column feeds
    ''' OperatorId, and WorkingDate is left as it was. With no rows the indexing fails and the
    ''' wrapped exception is thrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                CollectionAgentCode = CInt(IIf(IsDBNull(.Rows(0)("CollectionAgentCode")), 0, .Rows(0)("CollectionAgentCode")))
                CustomerNumber = CInt(IIf(IsDBNull(.Rows(0)("CustomerNumber")), 0, .Rows(0)("CustomerNumber")))
                CommissionCreditAcno = CDbl(IIf(IsDBNull(.Rows(0)("CommissionCreditAcno")), 0, .Rows(0)("CommissionCreditAcno")))
                CommissionCurrency = CStr(IIf(IsDBNull(.Rows(0)("CommissionCurrency")), "", .Rows(0)("CommissionCurrency")))
                Remark = CStr(IIf(IsDBNull(.Rows(0)("Remark")), "", .Rows(0)("Remark")))
                OpenDate = IIf(IsDBNull(.Rows(0)("OpenDate")), Nothing, .Rows(0)("OpenDate"))
                OperatorId = CInt(IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator")))
                Supervisor = CInt(IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor")))
                EntryNode = CInt(IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")))
                EntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), Nothing, .Rows(0)("EntryTime"))
                AuthoNode = CInt(IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode")))
                AuthoTime = IIf(IsDBNull(.Rows(0)("AuthoTime")), Nothing, .Rows(0)("AuthoTime"))
                Authorised = CInt(IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised")))
                Status = CInt(IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status")))
                CorrectionOpr = CInt(IIf(IsDBNull(.Rows(0)("CorrectionOpr")), 0, .Rows(0)("CorrectionOpr")))
                CorrectionSpr = CInt(IIf(IsDBNull(.Rows(0)("CorrectionSpr")), 0, .Rows(0)("CorrectionSpr")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
#End Region

#Region " Fill recordset Method "
    ''' <summary>
    ''' Copies the properties back into row 0. Each zero or empty test yields the same value on both
    ''' branches, so numbers and strings are written as they are, except that a Nothing string
    ''' compares equal to "" and is stored as "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("CollectionAgentCode") = IIf(CollectionAgentCode = 0, 0, CollectionAgentCode)
                .Rows(0)("CustomerNumber") = IIf(CustomerNumber = 0, 0, CustomerNumber)
                .Rows(0)("CommissionCreditAcno") = IIf(CommissionCreditAcno = 0, 0, CommissionCreditAcno)
                .Rows(0)("CommissionCurrency") = IIf(CommissionCurrency = "", "", CommissionCurrency)
                .Rows(0)("Remark") = IIf(Remark = "", "", Remark)
                ' Nothing, DBNull or any non-date becomes DBNull; a valid date is written
                ' unchanged.
                .Rows(0)("OpenDate") = IIf(IsNothing(OpenDate) OrElse IsDBNull(OpenDate) OrElse Not (IsDate(OpenDate)), DBNull.Value, OpenDate)
                .Rows(0)("Operator") = IIf(OperatorId = 0, 0, OperatorId)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, 0, Supervisor)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, 0, EntryNode)
                .Rows(0)("EntryTime") = IIf(IsNothing(EntryTime) OrElse IsDBNull(EntryTime) OrElse Not (IsDate(EntryTime)), DBNull.Value, EntryTime)
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, 0, AuthoNode)
                .Rows(0)("AuthoTime") = IIf(IsNothing(AuthoTime) OrElse IsDBNull(AuthoTime) OrElse Not (IsDate(AuthoTime)), DBNull.Value, AuthoTime)
                .Rows(0)("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                .Rows(0)("CorrectionOpr") = IIf(CorrectionOpr = 0, 0, CorrectionOpr)
                .Rows(0)("CorrectionSpr") = IIf(CorrectionSpr = 0, 0, CorrectionSpr)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

#End Region

#Region " Get Record "
    ''' <summary>
    ''' Replaces rsMain with the table the data layer returns for the code. It returns True and
    ''' refreshes the properties only when that table has at least one row; with none, rsMain keeps
    ''' the empty table and the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(pAgentCode As Int32, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dbData As VirData.dCMSCollAgentMast
        Try
            dbData = New VirData.dCMSCollAgentMast
            dbData = New VirData.dCMSCollAgentMast
            rsMain = dbData.GetRecord(pAgentCode)
            GetRecord = False
            ' A Nothing table and a zero-row table both give False.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dbData = Nothing
        End Try
    End Function
#End Region

#Region " Get List "
    ''' <summary>
    ''' Passes the data layer's table straight through; clearing dt in Finally does not affect the
    ''' caller, because Return has already taken the reference.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim objData As VirData.dCMSCollAgentMast
        Dim dt As New DataTable

        Try
            objData = New VirData.dCMSCollAgentMast
            dt = objData.GetList
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dt = Nothing
            objData = Nothing
        End Try
    End Function
#End Region

#Region "Record Methods"
    ''' <summary>
    ''' Insert reloads rsMain through GetRecord(0) so the new row gets that table's columns, and
    ''' expects no record with code 0, since a returned row would let FillProperties replace the
    ''' caller's values. Update expects rsMain to be loaded by an earlier GetRecord. The order is
    ''' fixed: history is taken from the old row, then FillRs overwrites it, then the save, then the
    ''' read-back.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As VirEnums.DataUpdateEnum) As Boolean
        Dim objData As New VirData.dCMSCollAgentMast
        Try
            objData = New VirData.dCMSCollAgentMast
            If UpdateMode = VirEnums.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = VirEnums.DataUpdateEnum.Insert Then
                GetRecord(0)
                Dim dr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' Authorised here is the property value, the loaded flag unless the caller changed it;
            ' history is only recorded for rows not yet authorised.
            If UpdateMode = VirEnums.DataUpdateEnum.Update Then
                If Authorised = 0 Then
                    RecordChanges(UpdateMode)
                End If
            End If
            ' Must follow RecordChanges, because it overwrites the old values that RecordChanges
            ' compares against.
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Reloads the properties from whatever the data layer left in row 0 after saving.
            FillProperties()
            objData = Nothing
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function
#End Region

#Region " Get AUTO NUMBER Methods "
    ''' <summary>
    ''' Returns the data layer's next number without assigning it to CollectionAgentCode.
    ''' </summary>
    Public Function AutoNo() As Int32
        Dim objData As New VirData.dCMSCollAgentMast

        Try
            Return objData.GetAutoNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)

        Finally
            objData = Nothing
        End Try

    End Function
#End Region

#Region "Record Changes Method"
    ''' <summary>
    ''' Compares five stored fields (CustomerNumber, CommissionCreditAcno, CommissionCurrency,
    ''' Remark, OpenDate) with the current properties and adds one history entry per difference. All
    ''' entries from one call share a single batch number, and that number is drawn even when no
    ''' field differs. It returns True when at least one entry was added.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As VirEnums.DataUpdateEnum) As Boolean
        Dim objHistory As New bChangeHistory(), lngBatch As Int32, bRunNo As bRunningNumbers
        Try
            RecordChanges = False
            If UpdateMode = VirEnums.DataUpdateEnum.Insert Then
                Return True
            End If
            If objHistory Is Nothing Then
                objHistory = New bChangeHistory()
            End If
            bRunNo = New bRunningNumbers
            ' Takes the next ChangeHistoryBatchID running number, which ties all entries from this
            ' save into one batch.
            lngBatch = CInt(bRunNo.NextNumber(VirEnums.RunningNumbersEnum.ChangeHistoryBatchID))
            With rsMain
                Dim strTable As String = "CMSCollAgentMst"
                ' A stored DBNull counts as 0, so DBNull against 0 logs nothing, while stored 5
                ' against a new 7 logs old "5" and new "7". Each entry also receives labelled
                ' text, the agent code, WorkingDate and CorrectionOpr.
                If IIf(IsDBNull(.Rows(0)("CustomerNumber")), 0, .Rows(0)("CustomerNumber")) <> CustomerNumber Then
                    objHistory.AddChanges(0, lngBatch, strTable, "CustomerNumber", CStr(IIf(IsDBNull(.Rows(0)("CustomerNumber")), "", .Rows(0)("CustomerNumber"))), CStr("Old Residence CustomerNumber:" & IIf(IsDBNull(.Rows(0)("CustomerNumber")), "", .Rows(0)("CustomerNumber"))), CStr(CustomerNumber), "New Residence CustomerNumber:" & CStr(CustomerNumber), Me.CollectionAgentCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, DBNull.Value, Me.CollectionAgentCode, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("CommissionCreditAcno")), 0, .Rows(0)("CommissionCreditAcno")) <> CommissionCreditAcno Then
                    objHistory.AddChanges(0, lngBatch, strTable, "CommissionCreditAcno", CStr(IIf(IsDBNull(.Rows(0)("CommissionCreditAcno")), "", .Rows(0)("CommissionCreditAcno"))), CStr("Old Residence CommissionCreditAcno:" & IIf(IsDBNull(.Rows(0)("CommissionCreditAcno")), "", .Rows(0)("CommissionCreditAcno"))), CStr(CommissionCreditAcno), "New Residence CommissionCreditAcno:" & CStr(CommissionCreditAcno), Me.CollectionAgentCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, DBNull.Value, Me.CollectionAgentCode, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' Strings compare with null mapped to "", so DBNull against "" is no change.
                If IIf(IsDBNull(.Rows(0)("CommissionCurrency")), "", .Rows(0)("CommissionCurrency")) <> CommissionCurrency Then
                    objHistory.AddChanges(0, lngBatch, strTable, "CommissionCurrency", CStr(IIf(IsDBNull(.Rows(0)("CommissionCurrency")), "", .Rows(0)("CommissionCurrency"))), CStr("Old Residence CommissionCurrency:" & IIf(IsDBNull(.Rows(0)("CommissionCurrency")), "", .Rows(0)("CommissionCurrency"))), CommissionCurrency, "New Residence CommissionCurrency:" & CommissionCurrency, Me.CollectionAgentCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, DBNull.Value, Me.CollectionAgentCode, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                If IIf(IsDBNull(.Rows(0)("Remark")), "", .Rows(0)("Remark")) <> Remark Then
                    objHistory.AddChanges(0, lngBatch, strTable, "Remark", CStr(IIf(IsDBNull(.Rows(0)("Remark")), "", .Rows(0)("Remark"))), CStr("Old Residence Remark:" & IIf(IsDBNull(.Rows(0)("Remark")), "", .Rows(0)("Remark"))), Remark, "New Residence Remark:" & Remark, Me.CollectionAgentCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, DBNull.Value, Me.CollectionAgentCode, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
                ' OpenDate is compared late-bound as Object after a stored DBNull is turned into
                ' Nothing.
                If IIf(IsDBNull(.Rows(0)("OpenDate")), Nothing, .Rows(0)("OpenDate")) <> OpenDate Then
                    objHistory.AddChanges(0, lngBatch, strTable, "OpenDate", CStr(IIf(IsDBNull(.Rows(0)("OpenDate")), "", .Rows(0)("OpenDate"))), CStr("Old Residence OpenDate:" & IIf(IsDBNull(.Rows(0)("OpenDate")), "", .Rows(0)("OpenDate"))), CStr(OpenDate), CStr("New Residence OpenDate:" & OpenDate), Me.CollectionAgentCode, 0, Me.WorkingDate, Me.CorrectionOpr, 0, 0, 0, DBNull.Value, Me.CollectionAgentCode, 0, Nothing, Nothing)
                    RecordChanges = True
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            bRunNo = Nothing
            objHistory = Nothing
        End Try
    End Function
#End Region

#Region " GET LIST Authorised "
    ''' <summary>
    ''' Forwards the branch and the optional supervisor (default 0) unchanged to the data layer and
    ''' returns its table.
    ''' </summary>
    Public Function GetListAuthorised(ByVal pBranchCode As Int32, Optional ByVal pSpr As Int32 = 0) As DataTable
        Dim objData As VirData.dCMSCollAgentMast, dt As New DataTable
        Try
            objData = New VirData.dCMSCollAgentMast
            dt = objData.GetListAuthorised(pBranchCode, pSpr)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAuthorised", gModuleName)
        Finally
            dt = Nothing
            objData = Nothing
        End Try
    End Function
#End Region

#Region " Pass Method "
    ''' <summary>
    ''' Loads the agent, stamps the authoriser, refuses self-authorisation, then marks the row
    ''' authorised (Authorised 1, AuthoTime now, AuthoNode the terminal, Status 0) and saves it. If
    ''' the operator is 12 and pSpr is 12, strError gets the entry-operator message and nothing is
    ''' saved. Every refusal returns False.
    ''' </summary>
    Public Function Pass(ByVal pAgent As Int32, ByRef pSpr As Int32, ByVal pTerminal As Int32, _
        ByVal pCorr As Int32) As Boolean
        Dim objData As New VirData.dCMSCollAgentMast, objHistory As New VirData.dChangeHistory
        Try
            If GetRecord(pAgent) Then
                ' Written before the checks; on a refusal this change stays only in the in-memory
                ' row and is never saved.
                rsMain.Rows(0)("Supervisor") = pSpr
                ' A nonzero CorrectionOpr marks the entry as a correction, so the authoriser is
                ' recorded as CorrectionSpr. In that branch the authoriser is compared with
                ' CorrectionOpr; otherwise with OperatorId, which GetRecord loaded from the
                ' Operator column.
                If rsMain.Rows(0)("CorrectionOpr") <> 0 Then
                    rsMain.Rows(0)("CorrectionSpr") = pSpr
                    If rsMain.Rows(0)("CorrectionSpr") = CorrectionOpr Then
                        strError = "Correction Operator and Authoriser can not be same|"
                        Exit Function
                    End If
                Else
                    If rsMain.Rows(0)("Supervisor") = OperatorId Then
                        strError = "Entry Operator and Authoriser can not be same|"
                        Exit Function
                    End If
                End If
                rsMain.Rows(0)("Authorised") = 1
                rsMain.Rows(0)("AuthoTime") = Now()
                rsMain.Rows(0)("AuthoNode") = pTerminal
                rsMain.Rows(0)("Status") = 0
                ' pCorr acts as a Boolean, so any nonzero value is passed on as the correction
                ' batch to update.
                If pCorr Then
                    objHistory.UpdateCorrectionBatch(pCorr, 0, pSpr, "", False)
                End If
                ' Saves the row as edited here; the properties still hold the values loaded by
                ' GetRecord.
                If objData.InsertUpdateRecord(rsMain) Then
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
#End Region

#Region " Reject  Method "
    ''' <summary>
    ''' Loads the agent and records the authoriser, time and terminal as Pass does, with no operator
    ''' comparison. A plain rejection saves Status 9. A correction (nonzero pCorr) saves Status 0
    ''' after restoring the old field values from batch pCorr. Messages come from the common
    ''' resource entries Msg0027 (save failed) and Msg0028 (not found).
    ''' </summary>
    Public Function Reject(ByVal pAgent As Int32, ByRef pSpr As Int32, ByVal pTerminal As Int32, _
    ByVal pCorr As Int32) As Boolean
        Dim objHistory As New VirData.dChangeHistory, objData As New VirData.dCMSCollAgentMast
        Try
            If GetRecord(pAgent) Then
                rsMain.Rows(0)("Supervisor") = pSpr
                rsMain.Rows(0)("Authorised") = 1
                rsMain.Rows(0)("AuthoTime") = Now()
                rsMain.Rows(0)("AuthoNode") = pTerminal
                rsMain.Rows(0)("Status") = 9
                If pCorr Then
                    rsMain.Rows(0)("Status") = 0
                    ' Writes old values into rsMain and saves after each one, before the final
                    ' save below stores the authorisation fields.
                    ReverseOldAgentValues(pCorr, 0, pAgent, pSpr)
                    objHistory.UpdateCorrectionBatch(pCorr, 0, pSpr, "", False)
                End If
                If objData.InsertUpdateRecord(rsMain) Then
                    Reject = True
                Else
                    strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0027") + "|"
                End If
            Else
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0028") + "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function
#End Region

#Region " Reverse all values to the Old Value in case Correction Entry is Rejected "
    ''' <summary>
    ''' Gets the history table code for "CMSCollAgentMst", fetches the entries for the batch, branch
    ''' and agent, and copies each entry's OldValue into the rsMain column whose zero-based index
    ''' equals its FieldCode. It returns True unless an exception is raised, even when no entries
    ''' match.
    ''' </summary>
    Private Function ReverseOldAgentValues(ByVal pBatchNo As Int32, ByVal pBranchId As Int32, ByVal pAcno As Int32, ByVal pSpr As Int32) As Boolean
        Dim objHistory As VirData.dChangeHistory, varfldCode As Int16, i As Int16, objData As New VirData.dCMSCollAgentMast, objTables As DataTable
        Try
            ReverseOldAgentValues = True
            objHistory = New VirData.dChangeHistory
            varfldCode = objHistory.GetTableCode("CMSCollAgentMst")
            objTables = objHistory.GetListByBatchId(pBatchNo, pBranchId, pAcno, Nothing, varfldCode, "")
            If objTables.Rows.Count > 0 Then
                For Each drChange As DataRow In objTables.Rows
                    ' Scans every column index, so a FieldCode of 1 writes the second column and
                    ' codes outside 0 to Count-1 are ignored.
                    For i = 0 To rsMain.Columns.Count - 1
                        If i = drChange("FieldCode") Then
                            rsMain.Rows(0)(i) = drChange("OldValue")
                            ' Saves once per restored field, so a batch of three entries causes
                            ' three writes before Reject's own save.
                            objData.InsertUpdateRecord(rsMain)
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldAgentValues", gModuleName)
        Finally
            objTables = Nothing
            objHistory = Nothing
        End Try
    End Function
#End Region

End Class
