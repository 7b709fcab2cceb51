' Holds one customer PIS details record as properties, loading it from and saving it through the
' dCustomerPISDetails data layer by way of the DataTable in rsMain. GetRecord fills rsMain and the
' properties, and InsertUpdateRecord copies the properties back into row 0 before saving. When an
' update touches an authorised record, the differences between the stored row and the properties
' go to change history first, and the record becomes unauthorised-modified. Pass and Reject reload
' the record and set the authorisation columns directly on the row. A rejected old record has its
' prior values restored from change history. The blnPass and blnReject flags are cleared only at
' the start of Pass and Reject, so after either has run on an instance, later updates through that
' instance skip change recording.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Each instance works on at most one record at a time, kept in rsMain; Dispose clears the rows and
''' disposes that table.
''' </summary>
Public Class bCustomerPISDetails
    Inherits BusinessCommon
    Implements IDisposable

    '
    '   Local variable(s) to hold property value(s)
    '
    Private mvarCustNo As Integer 'local copy
    ''' <summary>
    ''' Each mvar field backs the property of the same name. Zero or an empty string stands for a
    ''' database NULL, because FillProperties reads NULL as 0 or "" and FillRs writes 0 or "" back
    ''' as NULL.
    ''' </summary>
    Private mvarBranchCode As Integer 'local copy
    Private mvarNriOcbCode As String 'local copy
    Private mvarInvestorType As Short 'local copy
    Private mvarBroker As Short 'local copy
    Private mvarPlaceIncorporation As String 'local copy
    ''' <summary>
    ''' Unlike the other fields, dates go through GetDateFromDB and GetDateForDB, so their NULL
    ''' handling lives in those helpers.
    ''' </summary>
    Private mvarDateIncorporation As Date 'local copy
    Private mvarPaidupCapital As Decimal 'local copy
    Private mvarPaidupCurrency As String 'local copy
    Private mvarBankRefNo As String 'local copy
    Private mvarRemarks As String 'local copy
    Private mvarStatus As Integer 'local copy
    Private mvarAuthorised As Integer 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarEntryTime As Date 'local copy
    Private mvarAuthoNode As Integer 'local copy
    Private mvarAuthoDateTime As Date 'local copy
    Private mvarDPType As Short 'local copy
    Private mvarDPid As String 'local copy
    Private mvarClientId As String 'local copy
    ''' <summary>
    ''' AcNo is held as a Double. Like the numeric fields, a value of 0 is saved as NULL.
    ''' </summary>
    Private mvarAcNo As Double 'local copy
    '
    '*  Variable used locally
    '*
    Private rsMain As DataTable
    ''' <summary>
    ''' Pass and Reject use this batch number, for UpdateCorrectionBatch and for the change-history
    ''' lookup when restoring old values. It is never assigned in this class, so callers set it
    ''' before those calls; otherwise it stays 0.
    ''' </summary>
    Public iBatchID As Integer
    Public ErrorStr As String
    ''' <summary>
    ''' Set True by Pass once the record is found. While it or blnReject is True, InsertUpdateRecord
    ''' neither records changes nor downgrades the authorisation state.
    ''' </summary>
    Private blnPass As Boolean
    ''' <summary>
    ''' Set True by Reject once the record is found, with the same effect on InsertUpdateRecord as
    ''' blnPass.
    ''' </summary>
    Private blnReject As Boolean

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so every wrapped exception names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerPISDetails"
    '**
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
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

    Public Property NriOcbCode() As String
        Get
            NriOcbCode = mvarNriOcbCode
        End Get
        Set(ByVal Value As String)
            mvarNriOcbCode = Value
        End Set
    End Property

    Public Property InvestorType() As Short
        Get
            InvestorType = mvarInvestorType
        End Get
        Set(ByVal Value As Short)
            mvarInvestorType = Value
        End Set
    End Property

    Public Property Broker() As Short
        Get
            Broker = mvarBroker
        End Get
        Set(ByVal Value As Short)
            mvarBroker = Value
        End Set
    End Property

    Public Property PlaceIncorporation() As String
        Get
            PlaceIncorporation = mvarPlaceIncorporation
        End Get
        Set(ByVal Value As String)
            mvarPlaceIncorporation = Value
        End Set
    End Property

    Public Property DateIncorporation() As Date
        Get
            DateIncorporation = mvarDateIncorporation
        End Get
        Set(ByVal Value As Date)
            mvarDateIncorporation = Value
        End Set
    End Property

    Public Property PaidupCapital() As Decimal
        Get
            PaidupCapital = mvarPaidupCapital
        End Get
        Set(ByVal Value As Decimal)
            mvarPaidupCapital = Value
        End Set
    End Property

    Public Property PaidupCurrency() As String
        Get
            PaidupCurrency = mvarPaidupCurrency
        End Get
        Set(ByVal Value As String)
            mvarPaidupCurrency = Value
        End Set
    End Property

    Public Property BankRefNo() As String
        Get
            BankRefNo = mvarBankRefNo
        End Get
        Set(ByVal Value As String)
            mvarBankRefNo = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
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

    Public Property Authorised() As Integer
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the database column "Operator", not "OperatorId", in both FillProperties and FillRs.
    ''' </summary>
    Public Property OperatorId() As Integer
        Get
            OperatorId = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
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

    Public Property AuthoDateTime() As Date
        Get
            AuthoDateTime = mvarAuthoDateTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthoDateTime = Value
        End Set
    End Property

    Public Property DPType() As Short
        Get
            DPType = mvarDPType
        End Get
        Set(ByVal Value As Short)
            mvarDPType = Value
        End Set
    End Property

    Public Property DPid() As String
        Get
            DPid = mvarDPid
        End Get
        Set(ByVal Value As String)
            mvarDPid = Value
        End Set
    End Property

    Public Property ClientId() As String
        Get
            ClientId = mvarClientId
        End Get
        Set(ByVal Value As String)
            mvarClientId = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    '**Subroutine to fill record from property values
    Private Sub FillProperties()

        ' rsTemp is only a second reference to the same DataTable as rsMain, so nothing is copied.
        Dim rsTemp As DataTable
        rsTemp = rsMain

        ' Reads only row 0, so the caller must have checked that the table has at least one row.
        ' IIf evaluates both branches and returns Object. Option Strict Off lets that Object
        ' convert to the property type on assignment; for example, a NULL InvestorType becomes 0.
        CustNo = IIf(IsDBNull(rsTemp.Rows(0).Item("CustNo")) = True, 0, rsTemp.Rows(0).Item("CustNo"))
        BranchCode = IIf(IsDBNull(rsTemp.Rows(0).Item("BranchCode")) = True, 0, rsTemp.Rows(0).Item("BranchCode"))
        NriOcbCode = IIf(IsDBNull(rsTemp.Rows(0).Item("NriOcbCode")) = True, "", rsTemp.Rows(0).Item("NriOcbCode"))
        InvestorType = IIf(IsDBNull(rsTemp.Rows(0).Item("InvestorType")) = True, 0, rsTemp.Rows(0).Item("InvestorType"))
        Broker = IIf(IsDBNull(rsTemp.Rows(0).Item("Broker")) = True, 0, rsTemp.Rows(0).Item("Broker"))
        PlaceIncorporation = IIf(IsDBNull(rsTemp.Rows(0).Item("PlaceIncorporation")) = True, "", rsTemp.Rows(0).Item("PlaceIncorporation"))
        ' Dates skip the IIf pattern, and conversion of NULL is left to GetDateFromDB.
        DateIncorporation = GetDateFromDB(rsTemp.Rows(0).Item("DateIncorporation"))
        PaidupCapital = IIf(IsDBNull(rsTemp.Rows(0).Item("PaidupCapital")) = True, 0, rsTemp.Rows(0).Item("PaidupCapital"))
        PaidupCurrency = IIf(IsDBNull(rsTemp.Rows(0).Item("PaidupCurrency")) = True, "", rsTemp.Rows(0).Item("PaidupCurrency"))
        BankRefNo = IIf(IsDBNull(rsTemp.Rows(0).Item("BankRefNo")) = True, "", rsTemp.Rows(0).Item("BankRefNo"))
        Remarks = IIf(IsDBNull(rsTemp.Rows(0).Item("Remarks")) = True, "", rsTemp.Rows(0).Item("Remarks"))
        Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")) = True, 0, rsTemp.Rows(0).Item("Status"))
        Authorised = IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")) = True, 0, rsTemp.Rows(0).Item("Authorised"))
        ' The "Operator" column feeds OperatorId.
        OperatorId = IIf(IsDBNull(rsTemp.Rows(0).Item("Operator")) = True, 0, rsTemp.Rows(0).Item("Operator"))
        Supervisor = IIf(IsDBNull(rsTemp.Rows(0).Item("Supervisor")) = True, 0, rsTemp.Rows(0).Item("Supervisor"))
        EntryNode = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryNode")) = True, 0, rsTemp.Rows(0).Item("EntryNode"))
        EntryTime = GetDateFromDB(rsTemp.Rows(0).Item("EntryTime"))
        AuthoNode = IIf(IsDBNull(rsTemp.Rows(0).Item("AuthoNode")) = True, 0, rsTemp.Rows(0).Item("AuthoNode"))
        AuthoDateTime = GetDateFromDB(rsTemp.Rows(0).Item("AuthoDateTime"))
        DPType = IIf(IsDBNull(rsTemp.Rows(0).Item("DPType")) = True, 0, rsTemp.Rows(0).Item("DPType"))
        DPid = IIf(IsDBNull(rsTemp.Rows(0).Item("DPid")) = True, "", rsTemp.Rows(0).Item("DPid"))
        ClientId = IIf(IsDBNull(rsTemp.Rows(0).Item("ClientId")) = True, "", rsTemp.Rows(0).Item("ClientId"))
        AcNo = IIf(IsDBNull(rsTemp.Rows(0).Item("AcNo")) = True, 0, rsTemp.Rows(0).Item("AcNo"))

        ' Clears only the local reference; rsMain still holds the table and its loaded row.
        rsTemp = Nothing

    End Sub

    '**Subroutine to fill record set from property values
    Private Sub FillRs()

        ' Writes into row 0 of rsMain, the same row that GetRecord loaded or that the insert path
        ' appended.
        Dim rsTemp As DataTable
        rsTemp = rsMain

        ' This is the inverse of FillProperties: any property equal to 0 or "" is stored as
        ' DBNull. A real zero can therefore not be saved; for example, PaidupCapital 0 is written
        ' as NULL and reads back as 0.
        rsTemp.Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
        rsTemp.Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
        rsTemp.Rows(0).Item("NriOcbCode") = IIf(NriOcbCode = "", DBNull.Value, NriOcbCode)
        rsTemp.Rows(0).Item("InvestorType") = IIf(InvestorType = 0, DBNull.Value, InvestorType)
        rsTemp.Rows(0).Item("Broker") = IIf(Broker = 0, DBNull.Value, Broker)
        rsTemp.Rows(0).Item("PlaceIncorporation") = IIf(PlaceIncorporation = "", DBNull.Value, PlaceIncorporation)
        ' All three dates convert through GetDateForDB rather than the zero test.
        rsTemp.Rows(0).Item("DateIncorporation") = GetDateForDB(DateIncorporation)
        rsTemp.Rows(0).Item("PaidupCapital") = IIf(PaidupCapital = 0, DBNull.Value, PaidupCapital)
        rsTemp.Rows(0).Item("PaidupCurrency") = IIf(PaidupCurrency = "", DBNull.Value, PaidupCurrency)
        rsTemp.Rows(0).Item("BankRefNo") = IIf(BankRefNo = "", DBNull.Value, BankRefNo)
        rsTemp.Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
        rsTemp.Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
        rsTemp.Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
        rsTemp.Rows(0).Item("Operator") = IIf(OperatorId = 0, DBNull.Value, OperatorId)
        rsTemp.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
        rsTemp.Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
        rsTemp.Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)
        rsTemp.Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
        rsTemp.Rows(0).Item("AuthoDateTime") = GetDateForDB(AuthoDateTime)
        rsTemp.Rows(0).Item("DPType") = IIf(DPType = 0, DBNull.Value, DPType)
        rsTemp.Rows(0).Item("DPid") = IIf(DPid = "", DBNull.Value, DPid)
        rsTemp.Rows(0).Item("ClientId") = IIf(ClientId = "", DBNull.Value, ClientId)
        rsTemp.Rows(0).Item("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)

        rsTemp = Nothing

    End Sub

    '**for getting the Details of a Customer PIS Details
    Public Function GetRecord(ByVal pCustomerNo As Integer) As Boolean
        ' Returns True only when the data layer yields at least one row. Otherwise it returns the
        ' default False, and the properties keep whatever values they had before.
        Dim ObjdCustomerPISDetails As dCustomerPISDetails
        Try
            ObjdCustomerPISDetails = New dCustomerPISDetails
            ' rsMain is replaced even when the result is empty. Later code that indexes Rows(0)
            ' depends on the caller having checked the return value.
            rsMain = ObjdCustomerPISDetails.GetRecord(pCustomerNo)
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            ' Any failure is wrapped with the method and module name and rethrown, so callers
            ' never see a False caused by an exception.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ObjdCustomerPISDetails = Nothing
        End Try

    End Function

    '** Update a Customer PIS Details
    '**
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        ' Saves the current property values. UpdateMode chooses whether a fresh row is built
        ' (Insert, or no table loaded yet) or the loaded row is edited. The return value is
        ' whatever the data layer's InsertUpdateRecord reports.
        Dim authVal As Short
        Dim blnTemp As Boolean
        Try
            Dim ObjdCustomerPISDetails As dCustomerPISDetails
            ObjdCustomerPISDetails = New dCustomerPISDetails
            ' Or evaluates both sides, which is harmless here. An update with no record loaded
            ' also takes this branch, so it is saved as a new row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Insert a new record
                rsMain = New DataTable
                ' Replaces rsMain with the data layer's result for customer number 0, which
                ' supplies the column layout. If that lookup returns a row, FillProperties also
                ' overwrites the properties with it.
                GetRecord(0)
                ' New records always start unauthorised, whatever the caller set.
                Authorised = AuthorisedEnum.UNAUTHORISED
                ' FillRs and the data layer use Rows(0), so the appended blank row is the one
                ' filled only when the lookup for customer 0 returned no rows.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' On update, change history is written only when neither Pass nor Reject has run on
            ' this instance and the record is currently authorised.
            If UpdateMode = DataUpdateEnum.Update Then
                authVal = Authorised
                If blnPass = False And blnReject = False Then
                    If Authorised = AuthorisedEnum.AUTHORISED Then
                        ' Must run before FillRs. RecordChanges compares rsMain row 0, which still
                        ' holds the stored values, against the new property values; after FillRs
                        ' both would match and nothing would be logged.
                        Call RecordChanges(UpdateMode)
                        ' An edited authorised record drops to unauthorised-modified, so it has to
                        ' be authorised again.
                        Authorised = AuthorisedEnum.UNAUTHORISED_MODIFIED
                    End If
                End If
            End If

            ' Copies every property, including the adjusted Authorised value, into row 0 before
            ' saving.
            Call FillRs()

            blnTemp = ObjdCustomerPISDetails.InsertUpdateRecord(rsMain)

            ObjdCustomerPISDetails = Nothing

            Return blnTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    '** Get the List of the Customer PIS Details
    '**
    Public Function GetList() As DataTable
        Dim ObjdCustomerPISDetails As dCustomerPISDetails
        Try
            ObjdCustomerPISDetails = New dCustomerPISDetails
            ' Returns the data layer's table as-is, without touching rsMain or the properties.
            GetList = ObjdCustomerPISDetails.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ObjdCustomerPISDetails = Nothing
        End Try
    End Function

    '** To get the Next NriOcbCode
    '**
    Public Function GetNextNriOcbCode(ByVal pCustomerName As String) As String
        Try
            Dim ObjdCustomerPISDetails As dCustomerPISDetails
            ObjdCustomerPISDetails = New dCustomerPISDetails
            ' The result comes entirely from the data layer for the given customer name; no state
            ' in this object changes.
            GetNextNriOcbCode = ObjdCustomerPISDetails.GetNextNriOcbCode(pCustomerName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextNriOcbCode", gModuleName)
        End Try

    End Function

    '
    Public Function Pass(ByVal CustomerID As Integer, ByVal AuthOption As AuthoIDEnum, ByVal iSpr As Integer, ByVal pBranchCode As Integer) As Boolean
        ' Both flags are cleared first and only blnPass is raised, so a later update on this
        ' instance skips change recording.
        blnPass = False
        blnReject = False
        Dim ObjCustomerPISDetails As dCustomerPISDetails
        Dim objChangeHistory As dChangeHistory
        Dim blnTemp As Boolean = False
        Try
            ObjCustomerPISDetails = New dCustomerPISDetails
            objChangeHistory = New dChangeHistory
            ' An unknown customer returns False without touching the batch or the database.
            If GetRecord(CustomerID) Then
                blnPass = True
                ' Authorised and Supervisor are set on the row, not the properties, so the
                ' properties keep the values loaded by GetRecord.
                rsMain.Rows(0).Item("Authorised") = AuthorisedEnum.AUTHORISED
                rsMain.Rows(0).Item("Supervisor") = iSpr
                ' Uses BranchCode as loaded from the record. The batch update runs before the
                ' save, so it happens even if the save returns False.
                objChangeHistory.UpdateCorrectionBatch(iBatchID, BranchCode, iSpr, "", False)
                ' The result is True only when the data layer reports a successful save.
                If ObjCustomerPISDetails.InsertUpdateRecord(rsMain) Then
                    blnTemp = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            ObjCustomerPISDetails = Nothing
        End Try
        Return blnTemp
    End Function

    ''' <summary>
    ''' CustomerID is a Double here. Option Strict Off converts it implicitly to Integer for
    ''' GetRecord and ReverseOldCustomerValues.
    ''' </summary>
    Public Function Reject(ByVal CustomerID As Double, ByVal AuthOption As AuthoIDEnum, ByVal iSpr As Integer, ByVal pBranchCode As Integer) As Boolean
        blnPass = False
        blnReject = False
        Dim ObjCustomerPISDetails As dCustomerPISDetails
        Dim objChangeHistory As dChangeHistory
        Dim blnTemp As Boolean = False

        Try
            ObjCustomerPISDetails = New dCustomerPISDetails
            objChangeHistory = New dChangeHistory

            If GetRecord(CustomerID) Then
                blnReject = True
                ' The row is marked authorised even on rejection. Rejection is expressed through
                ' Status for new records, or by restoring old values for modified ones.
                rsMain.Rows(0).Item("Authorised") = AuthorisedEnum.AUTHORISED
                ' For a new record, the supervisor is stamped and Status is set to Rejected. For
                ' an old record, the changed fields are rolled back. Any other AuthOption changes
                ' only Authorised.
                If AuthOption = AuthoIDEnum.NEW_RECORD Then
                    rsMain.Rows(0).Item("Supervisor") = iSpr
                    rsMain.Rows(0).Item("Status") = StatusEnum.Rejected
                ElseIf AuthOption = AuthoIDEnum.OLD_RECORD Then
                    ' ReverseOldCustomerValues returns True unless it throws, in which case the
                    ' exception propagates. The correction batch is therefore updated whenever the
                    ' restore completes.
                    If ReverseOldCustomerValues(iBatchID, BranchCode, CustomerID, iSpr) = True Then
                        objChangeHistory.UpdateCorrectionBatch(iBatchID, BranchCode, iSpr, "", False)
                    End If
                End If
                ' Saves the row with whatever the branch above changed.
                If ObjCustomerPISDetails.InsertUpdateRecord(rsMain) Then
                    blnTemp = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            ObjCustomerPISDetails = Nothing
            objChangeHistory = Nothing
        End Try
        Return blnTemp
    End Function

    ''' <summary>
    ''' Rolls rsMain row 0 back to the old values held in change history for this batch, branch,
    ''' customer and table. It changes only the in-memory row; the caller saves it.
    ''' </summary>
    Private Function ReverseOldCustomerValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pCustNo As Integer, ByVal pSpr As Integer) As Boolean
        Dim intFieldCode As Short
        Dim tblChanges As DataTable
        Dim tblCode As Short
        Dim objChangeHistory As dChangeHistory
        Dim rowChangeHistory As DataRow
        ' True is the only value this function returns; failures surface as rethrown exceptions.
        ReverseOldCustomerValues = True
        'checks all the values of the customer and updates those values with old values
        Try
            objChangeHistory = New dChangeHistory
            ' The change-history table code is looked up by the table name "customerPISDetails".
            tblCode = objChangeHistory.GetTableCode("customerPISDetails")
            'get all the fields
            tblChanges = objChangeHistory.GetListByBatchId(pBatchNo, pBranchId, pCustNo, Nothing, tblCode, "")
            ' With no change rows, row 0 is left as loaded.
            If tblChanges.Rows.Count > 0 Then
                For Each rowChangeHistory In tblChanges.Rows
                    ' FieldCode is treated as a zero-based column ordinal into rsMain; the inner
                    ' loop just finds the matching index. For example, FieldCode 4 restores the
                    ' fifth column. Codes outside the column range match nothing and are ignored,
                    ' and when several rows name the same field, the last one processed wins.
                    For intFieldCode = 0 To rsMain.Columns.Count - 1
                        If intFieldCode = rowChangeHistory.Item("FieldCode") Then
                            rsMain.Rows(0).Item(intFieldCode) = rowChangeHistory.Item("OldValue")
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldCustomerValues", gModuleName)
        Finally
            objChangeHistory = Nothing
            tblChanges = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Writes one change-history entry for each tracked field whose stored value in rsMain differs
    ''' from its property value. It returns True if any entry was written, or immediately for an
    ''' insert.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean

        '            **************************************************************
        '            ** Recording the changes occurred in the record
        '            **************************************************************

        Dim blnTemp As Boolean
        Dim dblModuleEvent As Integer
        Dim tmpWorkingDate As Object
        Dim objChangeHistory As New bChangeHistory
        ' A separate instance loads the stored record so its BranchCode and OperatorId can be
        ' passed to AddChanges. The entries therefore carry the stored record's branch and
        ' operator, not this object's values.
        Dim objCustomerPISDetails As New bCustomerPISDetails
        Dim objRunningNumbers As bRunningNumbers
        Try
            blnTemp = False
            ' Inserts have no old values to compare, so nothing is logged.
            If UpdateMode = DataUpdateEnum.Insert Then
                blnTemp = True
                Return blnTemp
            End If

            objCustomerPISDetails.GetRecord(CustNo)
            tmpWorkingDate = FetchWorkingDate(BranchCode)
            If (objChangeHistory Is Nothing) Then objChangeHistory = New bChangeHistory

            objRunningNumbers = New bRunningNumbers
            ' One batch number is drawn per call and shared by all entries of this update, which
            ' lets them be found together later. A number is used up even when no field differs.
            dblModuleEvent = objRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                With .Rows(0)
                    ' The stored value is read with NULL as 0 or "", the same convention as
                    ' FillProperties. For example, a stored Broker of NULL against a property
                    ' value of 3 compares 0 with 3 and logs old 0, new 3, with the text "Old
                    ' Broker:0". Only twelve fields are compared; CustNo, BranchCode, NriOcbCode,
                    ' Status, the authorisation fields, the node fields and the time fields are
                    ' not tracked.
                    If IIf(IsDBNull(.Item("InvestorType")) = True, 0, .Item("InvestorType")) <> InvestorType Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "InvestorType", IIf(IsDBNull(.Item("InvestorType")) = True, 0, .Item("InvestorType")), "Old InvestorType:" & IIf(IsDBNull(.Item("InvestorType")) = True, 0, .Item("InvestorType")), InvestorType, "New InvestorType:" & InvestorType, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("Broker")) = True, 0, .Item("Broker")) <> Broker Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "Broker", IIf(IsDBNull(.Item("Broker")) = True, 0, .Item("Broker")), "Old Broker:" & IIf(IsDBNull(.Item("Broker")) = True, 0, .Item("Broker")), Broker, "New Broker:" & Broker, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("PlaceIncorporation")) = True, "", .Item("PlaceIncorporation")) <> PlaceIncorporation Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "PlaceIncorporation", IIf(IsDBNull(.Item("PlaceIncorporation")) = True, "", .Item("PlaceIncorporation")), "Old PlaceIncorporation:" & IIf(IsDBNull(.Item("PlaceIncorporation")) = True, "", .Item("PlaceIncorporation")), PlaceIncorporation, "New PlaceIncorporation:" & PlaceIncorporation, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    ' A NULL stored date compares as Date.MinValue, so it counts as unchanged only
                    ' if the property also holds Date.MinValue.
                    If IIf(IsDBNull(.Item("DateIncorporation")) = True, Date.MinValue, .Item("DateIncorporation")) <> DateIncorporation Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "DateIncorporation", IIf(IsDBNull(.Item("DateIncorporation")) = True, Date.MinValue, .Item("DateIncorporation")), "Old DateIncorporation:" & IIf(IsDBNull(.Item("DateIncorporation")) = True, Date.MinValue, .Item("DateIncorporation")), DateIncorporation, "New DateIncorporation:" & DateIncorporation, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("PaidupCapital")) = True, 0, .Item("PaidupCapital")) <> PaidupCapital Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "PaidupCapital", IIf(IsDBNull(.Item("PaidupCapital")) = True, 0, .Item("PaidupCapital")), "Old PaidupCapital:" & IIf(IsDBNull(.Item("PaidupCapital")) = True, 0, .Item("PaidupCapital")), PaidupCapital, "New PaidupCapital:" & PaidupCapital, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("PaidupCurrency")) = True, "", .Item("PaidupCurrency")) <> PaidupCurrency Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "PaidupCurrency", IIf(IsDBNull(.Item("PaidupCurrency")) = True, "", .Item("PaidupCurrency")), "Old PaidupCurrency:" & IIf(IsDBNull(.Item("PaidupCurrency")) = True, "", .Item("PaidupCurrency")), PaidupCurrency, "New PaidupCurrency:" & PaidupCurrency, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("BankRefNo")) = True, "", .Item("BankRefNo")) <> BankRefNo Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "BankRefNo", IIf(IsDBNull(.Item("BankRefNo")) = True, "", .Item("BankRefNo")), "Old BankRefNo:" & IIf(IsDBNull(.Item("BankRefNo")) = True, "", .Item("BankRefNo")), BankRefNo, "New BankRefNo:" & BankRefNo, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("Remarks")) = True, "", .Item("Remarks")) <> Remarks Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "Remarks", IIf(IsDBNull(.Item("Remarks")) = True, "", .Item("Remarks")), "Old Remarks:" & IIf(IsDBNull(.Item("Remarks")) = True, "", .Item("Remarks")), Remarks, "New Remarks:" & Remarks, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("DPType")) = True, 0, .Item("DPType")) <> DPType Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "DPType", IIf(IsDBNull(.Item("DPType")) = True, 0, .Item("DPType")), "Old DPType:" & IIf(IsDBNull(.Item("DPType")) = True, 0, .Item("DPType")), DPType, "New DPType:" & DPType, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("DPid")) = True, "", .Item("DPid")) <> DPid Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "DPid", IIf(IsDBNull(.Item("DPid")) = True, "", .Item("DPid")), "Old DPid:" & IIf(IsDBNull(.Item("DPid")) = True, "", .Item("DPid")), DPid, "New DPid:" & DPid, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("ClientId")) = True, "", .Item("ClientId")) <> ClientId Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "ClientId", IIf(IsDBNull(.Item("ClientId")) = True, "", .Item("ClientId")), "Old ClientId:" & IIf(IsDBNull(.Item("ClientId")) = True, "", .Item("ClientId")), ClientId, "New ClientId:" & ClientId, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                    If IIf(IsDBNull(.Item("AcNo")) = True, 0, .Item("AcNo")) <> AcNo Then
                        objChangeHistory.AddChanges(objCustomerPISDetails.BranchCode, dblModuleEvent, "customerpisdetails", "AcNo", IIf(IsDBNull(.Item("AcNo")) = True, 0, .Item("AcNo")), "Old AcNo:" & IIf(IsDBNull(.Item("AcNo")) = True, 0, .Item("AcNo")), AcNo, "New AcNo:" & AcNo, CustNo, 0, tmpWorkingDate, objCustomerPISDetails.OperatorId, 0, 0, 0, DBNull.Value, CustNo, 0, Nothing, Nothing)
                        blnTemp = True
                    End If
                End With
            End With

            ' InsertUpdateRecord ignores this result and downgrades the authorisation state either
            ' way.
            RecordChanges = blnTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            objRunningNumbers = Nothing
            objChangeHistory = Nothing
        End Try

    End Function

    '
    '** Class Deactivation
    '
    Private disposed As Boolean = False


    ''' <summary>
    ''' This is the standard dispose pattern; SuppressFinalize tells the runtime not to finalize
    ''' this object after an explicit Dispose.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)
        ' The disposed flag makes repeat calls do nothing.
        If Not disposed Then
            disposed = True
            If rsMain Is Nothing = False Then
                If rsMain.Rows.Count <> 0 Then
                    ' Rows are cleared before the table is disposed, and rsMain is then released,
                    ' so later use of the record methods starts from Nothing.
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

End Class
