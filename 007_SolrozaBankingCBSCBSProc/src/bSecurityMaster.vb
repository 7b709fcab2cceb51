' Keeps one security master record in private fields and moves it between those fields and the
' single-row DataTable rsMain. GetRecord or GetRecordBySecurityID loads rsMain and copies it into
' the properties with FillProperties. A caller then changes the properties and calls
' InsertUpdateRecord, which logs field differences through RecordChanges, writes the properties
' back with FillRs and saves through dSecurityMaster. IsValidSecurity checks a stored security
' before it is used against a limit, and Reject undoes pending changes from the change history.
' Update, Reject and the reversal all read rsMain.Rows(0), so a record must be loaded on the same
' instance first.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bSecurityMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed, with the failing method's name, to LANVOVEXError in every Catch block so that
    ''' rethrown errors carry the class of origin.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityMaster"

    Private mvarCustomerNo As Integer
    Private mvarBranchCode As Integer
    Private mvarSecurityBaseCode As Short
    Private mvarSecurityId As Integer
    Private mvarSecurityAmount As Decimal
    Private mvarUsedAmount As Decimal
    Private mvarEntryOpr As Short
    Private mvarEntrySpr As Short
    Private mvarEntryNode As Integer
    ''' <summary>
    ''' Declared as Object, not Date, so that it can hold DBNull.Value. FillProperties stores DBNull
    ''' here for a null column, and FillRs writes the value back unchanged.
    ''' </summary>
    Private mvarEntryTime As Object
    ''' <summary>
    ''' InsertUpdateRecord branches on the values 2, 9 and 7. IsValidSecurity rejects 7 with the
    ''' message "Security Already Released". Reject reverses master fields only for 2.
    ''' </summary>
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarAllotmentOpr As Short
    Private mvarAllotmentNode As Integer
    Private mvarBatchId As Integer
    Private mvarMortgageNo As Integer
    ''' <summary>
    ''' Read only by Reject, which passes it to MarkhistoryAutho. Callers must set it before
    ''' rejecting.
    ''' </summary>
    Public AUthoNode As Integer
    'local copy
    Private mvarErrorStr As String = String.Empty

    ''' <summary>
    ''' GetRecord replaces this table on every call, even when no master row is found for the given
    ''' keys.
    ''' </summary>
    Public SecurityDataDisplayList As New DataTable

    ''' <summary>
    ''' Only Rows(0) is ever used. FillProperties reads it, FillRs writes it, and RecordChanges
    ''' compares it with the properties. Methods that index Rows(0) fail when the table is empty.
    ''' </summary>
    Private rsMain As DataTable


    Public ReadOnly Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
    End Property


    Public Property CustomerNo() As Integer
        Get
            CustomerNo = mvarCustomerNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustomerNo = Value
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

    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityBaseCode = Value
        End Set
    End Property

    Public Property SecurityId() As Integer
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal Value As Integer)
            mvarSecurityId = Value
        End Set
    End Property

    Public Property SecurityAmount() As Decimal
        Get
            SecurityAmount = mvarSecurityAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarSecurityAmount = Value
        End Set
    End Property

    Public Property UsedAmount() As Decimal
        Get
            UsedAmount = mvarUsedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedAmount = Value
        End Set
    End Property

    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Short)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal Value As Short)
            mvarEntrySpr = Value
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

    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property BatchId() As Integer
        Get
            BatchId = mvarBatchId
        End Get
        Set(ByVal Value As Integer)
            mvarBatchId = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property AllotmentOpr() As Short
        Get
            AllotmentOpr = mvarAllotmentOpr
        End Get
        Set(ByVal Value As Short)
            mvarAllotmentOpr = Value
        End Set
    End Property

    Public Property AllotmentNode() As Integer
        Get
            AllotmentNode = mvarAllotmentNode
        End Get
        Set(ByVal Value As Integer)
            mvarAllotmentNode = Value
        End Set
    End Property

    Public Property MortgageNo() As Integer
        Get
            MortgageNo = mvarMortgageNo
        End Get
        Set(ByVal Value As Integer)
            mvarMortgageNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties, turning null columns into 0 and a null
    ''' EntryTime into DBNull. Option Strict Off lets the Object returned by IIf convert to Short,
    ''' Integer or Decimal at run time. A value that does not fit, such as 40000 into a Short
    ''' property, raises an error that is rewrapped and rethrown. An empty rsMain fails the same
    ''' way.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain
            CustomerNo = IIf(IsDBNull(rsTemp.Rows(0)("CustomerNo")), 0, rsTemp.Rows(0)("CustomerNo"))
            BranchCode = IIf(IsDBNull(rsTemp.Rows(0)("BranchCode")), 0, rsTemp.Rows(0)("BranchCode"))
            SecurityBaseCode = IIf(IsDBNull(rsTemp.Rows(0)("SecurityBaseCode")), 0, rsTemp.Rows(0)("SecurityBaseCode"))
            SecurityId = IIf(IsDBNull(rsTemp.Rows(0)("SecurityId")), 0, rsTemp.Rows(0)("SecurityId"))
            SecurityAmount = IIf(IsDBNull(rsTemp.Rows(0)("SecurityAmount")), 0, rsTemp.Rows(0)("SecurityAmount"))
            UsedAmount = IIf(IsDBNull(rsTemp.Rows(0)("UsedAmount")), 0, rsTemp.Rows(0)("UsedAmount"))
            EntryOpr = IIf(IsDBNull(rsTemp.Rows(0)("EntryOpr")), 0, rsTemp.Rows(0)("EntryOpr"))
            EntrySpr = IIf(IsDBNull(rsTemp.Rows(0)("EntrySpr")), 0, rsTemp.Rows(0)("EntrySpr"))
            EntryNode = IIf(IsDBNull(rsTemp.Rows(0)("EntryNode")), 0, rsTemp.Rows(0)("EntryNode"))
            EntryTime = IIf(IsDBNull(rsTemp.Rows(0)("EntryTime")), DBNull.Value, rsTemp.Rows(0)("EntryTime"))
            Status = IIf(IsDBNull(rsTemp.Rows(0)("Status")), 0, rsTemp.Rows(0)("Status"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0)("Authorised")), 0, rsTemp.Rows(0)("Authorised"))
            AllotmentOpr = IIf(IsDBNull(rsTemp.Rows(0)("AllotmentOpr")), 0, rsTemp.Rows(0)("AllotmentOpr"))
            AllotmentNode = IIf(IsDBNull(rsTemp.Rows(0)("AllotmentNode")), 0, rsTemp.Rows(0)("AllotmentNode"))
            MortgageNo = IIf(IsDBNull(rsTemp.Rows(0)("MortgageNo")), 0, rsTemp.Rows(0)("MortgageNo"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties: any property equal to 0 is stored as DBNull. For
    ''' example, a UsedAmount of 0 is saved as null and comes back as 0 on the next load. Status and
    ''' EntryTime are written without this mapping, so a Status of 0 is stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTemp As DataTable


        Try

            rsTemp = rsMain
            rsTemp.Rows(0)("CustomerNo") = IIf(CustomerNo = 0, DBNull.Value, CustomerNo)
            rsTemp.Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            rsTemp.Rows(0)("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            rsTemp.Rows(0)("SecurityId") = IIf(SecurityId = 0, DBNull.Value, SecurityId)
            rsTemp.Rows(0)("SecurityAmount") = IIf(SecurityAmount = 0, DBNull.Value, SecurityAmount)
            rsTemp.Rows(0)("UsedAmount") = IIf(UsedAmount = 0, DBNull.Value, UsedAmount)
            rsTemp.Rows(0)("EntryOpr") = IIf(EntryOpr = 0, DBNull.Value, EntryOpr)
            rsTemp.Rows(0)("EntrySpr") = IIf(EntrySpr = 0, DBNull.Value, EntrySpr)
            rsTemp.Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            rsTemp.Rows(0)("EntryTime") = EntryTime
            rsTemp.Rows(0)("Status") = Status
            rsTemp.Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            rsTemp.Rows(0)("AllotmentOpr") = IIf(AllotmentOpr = 0, DBNull.Value, AllotmentOpr)
            rsTemp.Rows(0)("AllotmentNode") = IIf(AllotmentNode = 0, DBNull.Value, AllotmentNode)
            rsTemp.Rows(0)("MortgageNo") = IIf(MortgageNo = 0, DBNull.Value, MortgageNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a master row exists. The detail list is refreshed in both branches.
    ''' When no row is found, the properties keep whatever values they held before, which
    ''' InsertUpdateRecord depends on for inserts.
    ''' </summary>
    Public Function GetRecord(ByVal pCustNo As Integer, ByVal pSecBaseCode As Short, ByVal pSecurityId As Integer) As Boolean
        Try
            rsMain = New dSecurityMaster().GetRecord(pCustNo, pSecBaseCode, pSecurityId)

            ' Option Strict Off turns the row count into a Boolean here, so any count other than
            ' zero counts as found.
            If rsMain.Rows.Count Then
                SecurityDataDisplayList = GetSecurityDataList(pSecurityId)
                FillProperties()
                GetRecord = True
            Else
                SecurityDataDisplayList = GetSecurityDataList(pSecurityId)
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds the select text by joining the integer id into the query and passes it to
    ''' dSecurityMaster.GetRecord together with zero keys. Unlike GetRecord, it leaves
    ''' SecurityDataDisplayList untouched.
    ''' </summary>
    Public Function GetRecordBySecurityID(ByVal pSecurityId As Integer) As Boolean
        Dim strLQuery As String = ""
        Try

            strLQuery = dbHelper.GetSelectQuery("securityMaster") & " where securityId = " & pSecurityId
            rsMain = New dSecurityMaster().GetRecord(0, 0, 0, strLQuery)

            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordBySecurityID = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordBySecurityID", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. For Update, the stored row must already be in rsMain, because
    ''' RecordChanges compares that row with the properties before FillRs overwrites it. The return
    ''' value is whatever the data layer's InsertUpdateRecord returns. The status 9 branch is the
    ''' only path that returns False without saving.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lDsObj As New dSecurityMaster
        Dim lRowChanged As Boolean
        Dim lRow As DataRow
        Dim lSecurityMastDet As dSecurityMastDet
        Try

            lDsObj = New dSecurityMaster
            ' delete is only authorisation process as updation cannot be done in this screen 


            If (UpdateMode = EnumClass.DataUpdateEnum.Insert) AndAlso (rsMain Is Nothing) Then
                rsMain = New DataTable
            End If

            ' For an insert, the zero-key lookup must come back empty. FillProperties is then
            ' skipped, the caller's property values survive, and the added row becomes Rows(0),
            ' which is the row FillRs fills.
            If (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
                ' Fetch the existing structure for the schema, which
                ' is why 0 is passed as parameter here
                GetRecord(0, 0, 0)
                lRow = rsMain.NewRow
                rsMain.Rows.Add(lRow)
            End If

            ' History is logged only for statuses 2, 7 and 9. Any other status goes straight to
            ' FillRs and the save. The Boolean returned by RecordChanges is not used.
            If (UpdateMode = EnumClass.DataUpdateEnum.Update) Then
                ' The Old Record will a Already Present For that Record So If Status is Authorised then update and reset the authorisation tag
                '                                                if deleted we will change its status to 1 and will keep its authorisation tag to 0

                If Me.Status = 2 Then
                    If Me.Authorised = 0 Then
                        ' Its a New Record
                        RecordChanges(UpdateMode)
                    Else
                        ' An authorised record in status 2 skips change logging entirely. Only
                        ' this data-layer call runs before the usual save.
                        Call lDsObj.UpdateSecurityDataForSecirityMaster(SecurityId, SecurityBaseCode)
                    End If

                ElseIf Me.Status = 9 Then
                    'Checking that if SecurityID has any reference from other table
                    'Then it should not be allowed to delete it. 
                    If lDsObj.IsSecurityIdReferenceExists(SecurityId) Then
                        ' String.Format with no arguments returns the resource text unchanged.
                        ' Returning here leaves rsMain and the stored row as they were.
                        mvarErrorStr = mvarErrorStr & String.Format(GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0132")) & "|"
                        Return False
                    Else
                        ' Logging happens before FillRs. Called after it, every comparison would
                        ' see equal values and nothing would be recorded.
                        RecordChanges(UpdateMode)
                    End If
                ElseIf Me.Status = 7 Then
                    RecordChanges(UpdateMode)
                End If

            End If

            ' Writes the properties into rsMain.Rows(0) so that the data layer saves the new
            ' values.
            FillRs()

            lRowChanged = lDsObj.InsertUpdateRecord(rsMain)

            ' Copies rsMain back into the properties after the save. Any zero that FillRs stored
            ' as DBNull reads back as 0.
            FillProperties()

            lDsObj = Nothing


            Return lRowChanged

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A serial number of 0 picks the data-layer overload without a serial number. Any other value
    ''' is passed on to narrow the list.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Integer, Optional ByVal pSerialNo As Short = 0) As DataTable
        Try
            Dim ltable As DataTable = New DataTable
            Dim lSecurityMastDet As dSecurityMastDet = New dSecurityMastDet

            If pSerialNo <> 0 Then
                ltable = lSecurityMastDet.GetSecurityDataList(pSecurityId, pSerialNo)
            Else
                ltable = lSecurityMastDet.GetSecurityDataList(pSecurityId)
            End If

            Return ltable
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Thin wrapper that returns the data layer's next id and rewraps any error.
    ''' </summary>
    Public Function GetNextSecurityID() As Integer
        Dim lDsObj As New dSecurityMaster
        Try
            Return lDsObj.GetNextSecurityID()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSecurityID", gModuleName)
        End Try

    End Function
    Public Function GetUnauthorisedRecord() As DataTable
        Dim lDsObj As New dSecurityMaster
        Try
            Return lDsObj.GetUnauthorisedRecord()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSecurityID", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns False with a text in strErrMsg at the first failed check. The checks run in this
    ''' order: the id exists, it is authorised, its status is not 7, SecurityAmount minus UsedAmount
    ''' is positive, SecurityAmount minus the charge total is positive, and no pending limit uses
    ''' it. mRemainingAmt is reset to 0 and set only after the amount checks pass. It therefore
    ''' keeps its value when only the last check fails.
    ''' </summary>
    Public Function IsValidSecurity(ByVal pSecBaseCode As Short, ByVal pSecurityId As Integer, ByRef strErrMsg As String, ByRef mRemainingAmt As Decimal) As Boolean

        Dim rsSecMastList As DataTable
        Dim rsSecData As DataTable
        Dim lDSObjSecurityMaster As dSecurityMaster
        Dim lRow As DataRow
        Dim lChargeAmt As Decimal
        Try
            strErrMsg = ""
            mRemainingAmt = 0
            lDSObjSecurityMaster = New dSecurityMaster
            rsSecMastList = lDSObjSecurityMaster.GetRecordBySecurityId(pSecBaseCode, pSecurityId)


            ' Sums valueN over the security's data rows with FieldNumber 99 and a status other
            ' than 9. The database's null function from GetIsNullForSQL turns an empty sum into 0.
            ' The query runs before the existence check, so it runs even for an unknown id.
            rsSecData = lDSObjSecurityMaster.OpenDataTable("select " & lDSObjSecurityMaster.GetIsNullForSQL & "(sum(valueN),0) as Amount  from securitydata where securityid = " & pSecurityId & " and status <> 9 and FieldNumber = 99", rsSecData)
            If rsSecData.Rows.Count > 0 Then
                ' Appending "" turns DBNull into an empty string, and Val reads an empty string as
                ' 0. The amount checks below use the same pattern.
                lChargeAmt = Val(rsSecData.Rows(0)("Amount") & "")
            Else
                lChargeAmt = 0
            End If

            If Not rsSecMastList.Rows.Count > 0 Then
                strErrMsg = "Invalid Security Id" : Return False
            End If

            lRow = rsSecMastList.Rows(0)

            ' OrElse stops a null Authorised from reaching the comparison with 0.
            If IsDBNull(lRow("Authorised")) OrElse lRow("Authorised") = 0 Then
                strErrMsg = "Record Not Authorised" : Return False
            End If

            If Val(lRow("Status").ToString) = 7 Then
                strErrMsg = "Security Already Released" : Return False
            End If

            ' Example: with SecurityAmount 50000 and UsedAmount 50000 the difference is 0, so the
            ' security is reported as used.
            If Val(lRow("SecurityAmount") & "") - Val(lRow("UsedAmount") & "") <= 0 Then
                strErrMsg = "Security Already Used " : Return False
            End If

            If Val(lRow("SecurityAmount") & "") - lChargeAmt <= 0 Then
                strErrMsg = "Security Already Used " : Return False
            End If

            ' When a charge total exists it replaces UsedAmount in the calculation. Example:
            ' SecurityAmount 100000, UsedAmount 30000 and charges 40000 give 60000. With no
            ' charges the same record gives 70000.
            If lChargeAmt <> 0 Then
                mRemainingAmt = CDec(Val(lRow("SecurityAmount") & "") - lChargeAmt)
            Else
                mRemainingAmt = CDec(Val(lRow("SecurityAmount") & "") - Val(lRow("UsedAmount") & ""))
            End If

            ' This check comes after mRemainingAmt is set, so a caller can see a remaining amount
            ' together with a False result.
            If lDSObjSecurityMaster.CheckSecurityUsed(pSecurityId) Then
                strErrMsg = "Security Already Used In Some Limit in Which Authorisation is pending " : Return False
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidSecurity", gModuleName)
        Finally
            lDSObjSecurityMaster = Nothing
            rsSecMastList = Nothing
            rsSecData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one AddChanges entry for each master field whose stored value in rsMain.Rows(0)
    ''' differs from the current property. Null stored values are treated as 0. All entries from one
    ''' call share a single batch number taken from running numbers and the bank's working date, and
    ''' a batch number is taken even when no field differs. Returns True if any field was logged.
    ''' Inserts return True at once without logging anything.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim lChangeHist As New bChangeHistory
        Dim lBnkparams As New bBankParameters
        Dim lRunningNumbersBAO As bRunningNumbers
        Dim lBatchId As Integer
        Dim lTableCode As Short
        Dim lComments As String
        Dim lRowchange As Boolean

        Try
            lRowchange = False
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then Return True

            If lChangeHist Is Nothing Then
                lChangeHist = New bChangeHistory
            End If

            ' Loads bank parameters so that WorkingDate can be passed with each history entry.
            lBnkparams.GetRecord()
            lRunningNumbersBAO = New bRunningNumbers
            lBatchId = lRunningNumbersBAO.NextNumber(EnumClass.RunningNumbersEnum.BatchId)
            With rsMain
                lComments = "SecurityMaster"
                ' An error while comparing or logging a field stops the remaining fields. The
                ' error is raised to the caller.
                'Customer No
                If IIf(IsDBNull(.Rows(0)("CustomerNo")), 0, (.Rows(0)("CustomerNo"))) <> Me.CustomerNo Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "CustomerNo", IIf(IsDBNull(.Rows(0)("CustomerNo")), 0, .Rows(0)("CustomerNo")), "Old Residence CustomerNo:" & IIf(IsDBNull(.Rows(0)("CustomerNo")), 0, .Rows(0)("CustomerNo")), Me.CustomerNo, "New Residence CustomerNo:" & Me.CustomerNo, Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'BranchCode
                If IIf(IsDBNull(.Rows(0)("BranchCode")), 0, (.Rows(0)("BranchCode"))) <> Me.BranchCode Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "BranchCode", IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode")), "Old Residence BranchCode:" & IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode")), Me.BranchCode, "New Residence BranchCode:" & Me.BranchCode, Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'SecurityBaseCode
                If IIf(IsDBNull(.Rows(0)("SecurityBaseCode")), 0, (.Rows(0)("SecurityBaseCode"))) <> Me.SecurityBaseCode Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "SecurityBaseCode", IIf(IsDBNull(.Rows(0)("SecurityBaseCode")), 0, .Rows(0)("SecurityBaseCode")), "Old Residence SecurityBaseCode:" & IIf(IsDBNull(.Rows(0)("SecurityBaseCode")), 0, .Rows(0)("SecurityBaseCode")), CStr(Me.SecurityBaseCode), "New Residence SecurityBaseCode:" & CStr(Me.SecurityBaseCode), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'SecurityId
                If IIf(IsDBNull(.Rows(0)("SecurityId")), 0, (.Rows(0)("SecurityId"))) <> Me.SecurityId Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "SecurityId", IIf(IsDBNull(.Rows(0)("SecurityId")), 0, .Rows(0)("SecurityId")), "Old Residence SecurityId:" & IIf(IsDBNull(.Rows(0)("SecurityId")), 0, .Rows(0)("SecurityId")), CStr(Me.SecurityId), "New Residence SecurityId:" & CStr(Me.SecurityId), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'SecurityAmount
                If IIf(IsDBNull(.Rows(0)("SecurityAmount")), 0, (.Rows(0)("SecurityAmount"))) <> Me.SecurityAmount Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "SecurityAmount", IIf(IsDBNull(.Rows(0)("SecurityAmount")), 0, .Rows(0)("SecurityAmount")), "Old Residence SecurityAmount:" & IIf(IsDBNull(.Rows(0)("SecurityAmount")), 0, .Rows(0)("SecurityAmount")), CStr(Me.SecurityAmount), "New Residence SecurityAmount:" & Me.SecurityAmount, Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'UsedAmount
                If IIf(IsDBNull(.Rows(0)("UsedAmount")), 0, (.Rows(0)("UsedAmount"))) <> Me.UsedAmount Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "UsedAmount", IIf(IsDBNull(.Rows(0)("UsedAmount")), 0, .Rows(0)("UsedAmount")), "Old Residence UsedAmount:" & IIf(IsDBNull(.Rows(0)("UsedAmount")), 0, .Rows(0)("UsedAmount")), CStr(Me.UsedAmount), "New Residence UsedAmount:" & Me.UsedAmount, Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'EntryOpr
                If IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, (.Rows(0)("EntryOpr"))) <> Me.EntryOpr Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "EntryOpr", IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr")), "Old Residence EntryOpr:" & IIf(IsDBNull(.Rows(0)("EntryOpr")), 0, .Rows(0)("EntryOpr")), CStr(Me.EntryOpr), "New Residence EntryOpr:" & CStr(Me.EntryOpr), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'EntrySpr
                If IIf(IsDBNull(.Rows(0)("EntrySpr")), 0, (.Rows(0)("EntrySpr"))) <> Me.EntrySpr Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "EntrySpr", IIf(IsDBNull(.Rows(0)("EntrySpr")), 0, .Rows(0)("EntrySpr")), "Old Residence EntrySpr:" & IIf(IsDBNull(.Rows(0)("EntrySpr")), 0, .Rows(0)("EntrySpr")), CStr(Me.EntrySpr), "New Residence EntrySpr:" & CStr(Me.EntrySpr), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'EntryNode
                If IIf(IsDBNull(.Rows(0)("EntryNode")), 0, (.Rows(0)("EntryNode"))) <> Me.EntryNode Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "EntryNode", IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")), "Old Residence EntryNode:" & IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")), CStr(Me.EntryNode), "New Residence EntryNode:" & CStr(Me.EntryNode), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'EntryTime
                If (.Rows(0)("EntryTime") & "") <> (Me.EntryTime & "") Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "EntryTime", IIf(IsDBNull(.Rows(0)("EntryTime")), "", .Rows(0)("EntryTime")), "Old Residence EntryTime:" & IIf(IsDBNull(.Rows(0)("EntryTime")), "", .Rows(0)("EntryTime")), Me.EntryTime & "", "New Residence EntryTime:" & Me.EntryTime, Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'Status
                If IIf(IsDBNull(.Rows(0)("Status")), 0, (.Rows(0)("Status"))) <> Me.Status Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "Status", IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status")), "Old Residence Status:" & IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status")), CStr(Me.Status), "New Residence Status:" & CStr(Me.Status), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'Authorised
                If IIf(IsDBNull(.Rows(0)("Authorised")), 0, (.Rows(0)("Authorised"))) <> Me.Authorised Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "Authorised", IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised")), "Old Residence Authorised:" & IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised")), CStr(Me.Authorised), "New Residence Authorised:" & CStr(Me.Authorised), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'AllotmentOpr
                If IIf(IsDBNull(.Rows(0)("AllotmentOpr")), 0, (.Rows(0)("AllotmentOpr"))) <> Me.AllotmentOpr Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "AllotmentOpr", IIf(IsDBNull(.Rows(0)("AllotmentOpr")), 0, .Rows(0)("AllotmentOpr")), "Old Residence AllotmentOpr:" & IIf(IsDBNull(.Rows(0)("AllotmentOpr")), 0, .Rows(0)("AllotmentOpr")), CStr(Me.AllotmentOpr), "New Residence AllotmentOpr:" & CStr(Me.AllotmentOpr), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'AllotmentNode
                If IIf(IsDBNull(.Rows(0)("AllotmentNode")), 0, (.Rows(0)("AllotmentNode"))) <> Me.AllotmentNode Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "AllotmentNode", IIf(IsDBNull(.Rows(0)("AllotmentNode")), 0, .Rows(0)("AllotmentNode")), "Old Residence AllotmentNode:" & IIf(IsDBNull(.Rows(0)("AllotmentNode")), 0, .Rows(0)("AllotmentNode")), CStr(Me.AllotmentNode), "New Residence AllotmentNode:" & CStr(Me.AllotmentNode), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
                'MortgageNo
                If IIf(IsDBNull(.Rows(0)("MortgageNo")), 0, (.Rows(0)("MortgageNo"))) <> Me.MortgageNo Then
                    lChangeHist.AddChanges(Me.BranchCode, lBatchId, lComments, "MortgageNo", IIf(IsDBNull(.Rows(0)("MortgageNo")), 0, .Rows(0)("MortgageNo")), "Old Residence MortgageNo:" & IIf(IsDBNull(.Rows(0)("MortgageNo")), 0, .Rows(0)("MortgageNo")), CStr(Me.MortgageNo), "New Residence MortgageNo:" & CStr(Me.MortgageNo), Me.SecurityId, 0, lBnkparams.WorkingDate, Me.EntryOpr, 0, 0, 0, DBNull.Value, Me.SecurityId)
                    lRowchange = True
                End If
            End With

            Return lRowchange

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            lRunningNumbersBAO = Nothing
            lChangeHist = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads the history rows for this batch, branch and security under the table code of
    ''' "SecurityMaster". For each row it writes OldValue into the rsMain column whose position
    ''' equals FieldCode. For example, a FieldCode of 5 restores column index 5. It saves after each
    ''' restored field. rsMain must hold the record, and the result is True unless an error is
    ''' rethrown.
    ''' </summary>
    Private Function ReverseOldSecurityMastValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pSecurityId As Integer, ByVal pSpr As Integer) As Boolean
        Dim lRow As DataRow
        Dim lColIndex As Short
        Dim lChangehist As dChangeHistory
        Dim lTableCode As Short
        Dim lSecMast As dSecurityMaster = New dSecurityMaster
        Dim lRsHistory As DataTable
        Try

            ReverseOldSecurityMastValues = True
            lChangehist = New dChangeHistory
            lTableCode = lChangehist.GetTableCode("SecurityMaster")
            ' The empty argument leaves that optional parameter at its default, so only the batch,
            ' branch, security and table code filter the history.
            lRsHistory = lChangehist.GetListByBatchId(pBatchNo, pBranchId, pSecurityId, , lTableCode)
            If lRsHistory.Rows.Count > 0 Then
                For Each lRow In lRsHistory.Rows
                    For lColIndex = 0 To rsMain.Columns.Count - 1
                        ' The column position must match the FieldCode stored in the history. A
                        ' FieldCode outside the column range matches nothing, and that history row
                        ' is skipped.
                        If lColIndex = lRow("FieldCode") Then
                            rsMain.Rows(0)(lColIndex) = lRow("OldValue")
                            lSecMast.InsertUpdateRecord(rsMain)
                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldSecurityMastValues", gModuleName)
        Finally
            lChangehist = Nothing
            lRsHistory = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Always reverses the detail values for the given security. Master fields are reversed and the
    ''' history marked only when the loaded Status is 2. Batch, branch and operator come from the
    ''' loaded properties, while pSecurityId drives the lookups, so the record must be loaded before
    ''' calling. Returns True unless an error is rethrown.
    ''' </summary>
    Public Function Reject(ByVal pSecurityId As Integer, ByRef pSpr As Integer) As Boolean
        Dim lChangehist As New dChangeHistory
        Dim lSecMastDetHist As bSecurityMastDetHistory
        Try

            lSecMastDetHist = New bSecurityMastDetHistory
            lSecMastDetHist.ReverseOldSecurityMastDetValues(pSecurityId)

            If Status = 2 Then
                ReverseOldSecurityMastValues(BatchId, BranchCode, pSecurityId, EntrySpr)
                ' Marks the batch's history entries with the loaded EntrySpr and AUthoNode. The
                ' final True is passed only on this reject path.
                lChangehist.MarkhistoryAutho(BatchId, BranchCode, EntrySpr, AUthoNode, True)
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            lSecMastDetHist = Nothing
        End Try
    End Function

End Class
