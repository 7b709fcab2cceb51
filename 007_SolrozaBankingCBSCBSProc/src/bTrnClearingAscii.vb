' Holds one line of a clearing batch and moves it between properties and a DataTable row from the
' dTrnClearingAscii data layer. GetRecord loads a row and FillProperties copies it into the
' properties, while InsertUpdateRecord calls FillRs to copy them back before saving. IsValid and
' PassReject hand the same fields to a bClearingTransactions object to validate and book them as
' transfer debits. PassReject also stamps authorisation fields on every valid line of a batch and
' writes the whole batch back in one call. The list methods return Nothing instead of an empty
' table, so callers must check for Nothing.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.EventArgs
Imports System

Public Class bTrnClearingAscii
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError by every Catch block, together with the method name, so
    ''' rethrown errors carry their source.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnClearingAscii"

    Private mvarBranchCode As Integer
    Private mvarBatchID As Integer
    Private mvarBatchSrNo As Integer
    Private mvarAcno As Double
    ''' <summary>
    ''' Declared as Object so it can hold either a date or DBNull.Value; FillProperties stores
    ''' DBNull.Value when the column is null.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarClgType As Short
    Private mvarAmount As Decimal
    Private mvarChequeDate As Object
    Private mvarChequeNumber As Integer
    Private mvarClgBankCode As Integer
    Private mvarClgBranchCode As Integer
    Private mvardrawername As String
    Private mvarEntryNode As Short
    ''' <summary>
    ''' Backing store shared by Operator_Renamed (Integer) and OperatorStr (String), so setting
    ''' either one changes the other.
    ''' </summary>
    Private mvarOperator As String
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarAuthorisationNode As Short
    Private mvarStatus As Short
    Private mvarInValid As Short
    Private mvarReturnReason As Short

    ''' <summary>
    ''' Reset to False at the start of IsValid and set to True only when validation fails and the
    ''' account lookup also fails.
    ''' </summary>
    Public InValidAccount As Boolean

    ''' <summary>
    ''' Assigned only on failure, by IsValid or PassReject, so it can still hold text from an
    ''' earlier failed call.
    ''' </summary>
    Public ErrorStr As String

    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal

    ''' <summary>
    ''' Table returned by the data layer. FillProperties and FillRs both work on its first row only,
    ''' so it must hold at least one row before either is called.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Current row written by FillRs; PassReject declares its own local dr that hides this field.
    ''' </summary>
    Private dr As DataRow

    Private mvarAcName As String
    Private mvarBKName As String
    Private mvarBrName As String

    ''' <summary>
    ''' Raised only from PassReject, once for each transaction it books successfully.
    ''' </summary>
    Public Event NotifyUser(ByVal strMessageLine As String)

    Public Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
        Set(ByVal value As String)
            mvarAcName = value
        End Set
    End Property

    Public Property BkName() As String
        Get
            BkName = mvarBKName
        End Get
        Set(ByVal value As String)
            mvarBKName = value
        End Set
    End Property

    Public Property BrName() As String
        Get
            BrName = mvarBrName
        End Get
        Set(ByVal value As String)
            mvarBrName = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property BatchID() As Integer
        Get
            BatchID = mvarBatchID
        End Get
        Set(ByVal value As Integer)
            mvarBatchID = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns DBNull.Value rather than Nothing after a load from a null column; FillRs
    ''' accepts either form.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property ClgType() As Short
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal value As Short)
            mvarClgType = value
        End Set
    End Property

    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal value As Object)
            mvarChequeDate = value
        End Set
    End Property

    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal value As Integer)
            mvarChequeNumber = value
        End Set
    End Property

    Public Property ClgBankCode() As Integer
        Get
            ClgBankCode = mvarClgBankCode
        End Get
        Set(ByVal value As Integer)
            mvarClgBankCode = value
        End Set
    End Property

    Public Property ClgBranchCode() As Integer
        Get
            ClgBranchCode = mvarClgBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarClgBranchCode = value
        End Set
    End Property

    Public Property drawername() As String
        Get
            drawername = mvardrawername
        End Get
        Set(ByVal value As String)
            mvardrawername = value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Short)
            mvarEntryNode = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the shared string field as an Integer, so each get and set converts between string
    ''' and Integer implicitly.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    ''' <summary>
    ''' String view of the same operator field; IsValid passes this form to the clearing
    ''' transaction.
    ''' </summary>
    Public Property OperatorStr() As String
        Get
            OperatorStr = mvarOperator
        End Get
        Set(ByVal value As String)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property AuthorisationNode() As Short
        Get
            AuthorisationNode = mvarAuthorisationNode
        End Get
        Set(ByVal value As Short)
            mvarAuthorisationNode = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property InValid() As Short
        Get
            InValid = mvarInValid
        End Get
        Set(ByVal value As Short)
            mvarInValid = value
        End Set
    End Property

    Public Property BatchSrNo() As Integer
        Get
            BatchSrNo = mvarBatchSrNo
        End Get
        Set(ByVal value As Integer)
            mvarBatchSrNo = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property ReturnReason() As Short
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(ByVal value As Short)
            mvarReturnReason = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property

    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and turns database nulls into defaults: 0 for
    ''' numbers, "" for text and DBNull.Value for the two dates. For example, a null ClgBankCode
    ''' becomes 0. The three currency fields are written to their backing fields directly, bypassing
    ''' the setters.
    ''' </summary>
    Private Sub FillProperties()
        Try
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            BatchID = IIf(IsDBNull(rsMain.Rows(0).Item("BatchId")), 0, rsMain.Rows(0).Item("BatchId"))
            BatchSrNo = IIf(IsDBNull(rsMain.Rows(0).Item("BatchSrNo")), 0, rsMain.Rows(0).Item("BatchSrNo"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), System.DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            ClgType = IIf(IsDBNull(rsMain.Rows(0).Item("ClgType")), 0, rsMain.Rows(0).Item("ClgType"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            ChequeDate = IIf(IsDBNull(rsMain.Rows(0).Item("ChequeDate")), System.DBNull.Value, rsMain.Rows(0).Item("ChequeDate"))
            ChequeNumber = IIf(IsDBNull(rsMain.Rows(0).Item("ChequeNumber")), 0, rsMain.Rows(0).Item("ChequeNumber"))
            ClgBankCode = IIf(IsDBNull(rsMain.Rows(0).Item("ClgBankCode")), 0, rsMain.Rows(0).Item("ClgBankCode"))
            ClgBranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("ClgBranchCode")), 0, rsMain.Rows(0).Item("ClgBranchCode"))
            drawername = IIf(IsDBNull(rsMain.Rows(0).Item("DrawerName")), "", rsMain.Rows(0).Item("DrawerName"))
            EntryNode = IIf(IsDBNull(rsMain.Rows(0).Item("EntryNode")), 0, rsMain.Rows(0).Item("EntryNode"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0).Item("Supervisor")), 0, rsMain.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
            AuthorisationNode = IIf(IsDBNull(rsMain.Rows(0).Item("AuthorisationNode")), 0, rsMain.Rows(0).Item("AuthorisationNode"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            InValid = IIf(IsDBNull(rsMain.Rows(0).Item("InValid")), 0, rsMain.Rows(0).Item("InValid"))
            ReturnReason = IIf(IsDBNull(rsMain.Rows(0).Item("ReturnReason")), 0, rsMain.Rows(0).Item("ReturnReason"))
            ' The currency fields are copied here, but the IsValid and PassReject paths never pass
            ' them to the clearing transaction.
            mvarCurrencyCode = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyCode")), "", rsMain.Rows(0).Item("CurrencyCode"))
            mvarCurrencyRate = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyRate")), 0, rsMain.Rows(0).Item("CurrencyRate"))
            mvarCurrencyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyAmount")), 0, rsMain.Rows(0).Item("CurrencyAmount"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of rsMain and turns most zeros
    ''' and empty strings back into DBNull. A null column therefore survives a load-and-save round
    ''' trip (null → 0 → null), while a stored 0 in those columns is saved back as null.
    ''' </summary>
    Private Sub FillRs()
        Try

            ' Always targets the first row, not the row that InsertUpdateRecord has just added.
            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr.Item("BatchId") = IIf(BatchID = 0, System.DBNull.Value, BatchID)
            dr.Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            dr.Item("TrnDate") = IIf(IsNothing(TrnDate), System.DBNull.Value, TrnDate)
            dr.Item("ClgType") = IIf(ClgType = 0, System.DBNull.Value, ClgType)
            ' Amount, Authorised, Status, InValid, CurrencyRate and CurrencyAmount are written as
            ' they are, so a zero in any of them is stored as 0 and not as null.
            dr.Item("Amount") = Amount
            dr.Item("ChequeDate") = IIf(IsNothing(ChequeDate), System.DBNull.Value, ChequeDate)
            dr.Item("ChequeNumber") = IIf(ChequeNumber = 0, System.DBNull.Value, ChequeNumber)
            dr.Item("ClgBankCode") = IIf(ClgBankCode = 0, System.DBNull.Value, ClgBankCode)
            dr.Item("ClgBranchCode") = IIf(ClgBranchCode = 0, System.DBNull.Value, ClgBranchCode)
            dr.Item("DrawerName") = IIf(drawername = "", System.DBNull.Value, drawername)
            dr.Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            dr.Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr.Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            dr.Item("Authorised") = Authorised
            dr.Item("AuthorisationNode") = IIf(AuthorisationNode = 0, System.DBNull.Value, AuthorisationNode)
            dr.Item("Status") = Status
            dr.Item("InValid") = InValid
            dr.Item("ReturnReason") = IIf(ReturnReason = 0, System.DBNull.Value, ReturnReason)
            dr.Item("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
            dr.Item("CurrencyRate") = mvarCurrencyRate
            dr.Item("CurrencyAmount") = mvarCurrencyAmount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer finds a row, and then loads it into the properties.
    ''' When no row matches, the function keeps its default False, leaves the properties unchanged
    ''' and still replaces rsMain with the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal lgBatchSrNo As Integer) As Boolean
        Dim MydTrnScroller As dTrnClearingAscii
        Try
            MydTrnScroller = New dTrnClearingAscii
            Me.rsMain = MydTrnScroller.GetRecord(lgBranchId, lgBatchId, lgBatchSrNo)
            ' Checked before FillProperties because that method reads Rows(0) and would throw on
            ' an empty table.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            MydTrnScroller = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer. In Insert mode, or when nothing has
    ''' been loaded yet, it first fetches a table for this branch and batch with serial number 0 to
    ''' get the column layout, then appends a blank row. On success it reloads the properties from
    ''' row 0, so any values the data layer wrote back into that row become visible to the caller.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim MydTrnScroller As dTrnClearingAscii
        Dim ReturnStatus As Boolean
        Try
            MydTrnScroller = New dTrnClearingAscii

            ' Or evaluates both sides; the Insert branch runs even when a record is already
            ' loaded.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' If this lookup finds a row, GetRecord also runs FillProperties and replaces the
                ' properties set by the caller before FillRs copies them out.
                Call GetRecord(Me.BranchCode, Me.BatchID, 0)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            Call FillRs()
            ' The data layer receives the whole table, not just the new row.
            ReturnStatus = MydTrnScroller.InsertUpdateRecord(rsMain)
            If ReturnStatus = True Then
                Call FillProperties()
            End If
            InsertUpdateRecord = ReturnStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            MydTrnScroller = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer to get the next batch number for the branch; nothing else here
    ''' is touched.
    ''' </summary>
    Public Function GetNextBatchId(ByVal lgBranchId As Integer) As Integer
        Dim MydTrnScroller As dTrnClearingAscii
        Try
            MydTrnScroller = New dTrnClearingAscii
            GetNextBatchId = MydTrnScroller.GetNextBatchId(lgBranchId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", g_modName)
        Finally
            MydTrnScroller = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the current line by loading it into a bClearingTransactions object set up as a
    ''' clearing-input transfer debit, then asking that object to validate. If validation fails, the
    ''' method copies the object's error text and checks whether the account itself exists, so
    ''' callers can tell a missing account apart from other failures.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim MybClearingTransactions As bClearingTransactions
        Dim mybAccounts As bAccounts
        Try
            MybClearingTransactions = New bClearingTransactions
            mybAccounts = New bAccounts
            IsValid = True
            InValidAccount = False
            With MybClearingTransactions
                .BranchCode = Me.BranchCode
                .Acno = Me.Acno
                .ClgType = Me.ClgType
                .BankCode = Me.ClgBankCode
                .ClgBranch = Me.ClgBranchCode
                .ChequeDate = Me.ChequeDate
                .ChequeNumber = Me.ChequeNumber
                .Amount = Me.Amount
                ' Voucher type, source module, transaction type and debit nature are fixed here
                ' and match the values PassReject uses when it books the same line.
                .VoucherType = VoucherTypesEnum.BuyDrafts
                .VoucherTakenFrom = ModuleTypesEnum.Clearing_Input
                .TrnType = TransactionTypeEnum.TransferDebit
                .CrDr = TransactionNatureEnum.Debit
                .OperatorStr = Me.OperatorStr
                .EntryNode = Me.EntryNode
                .drawername = Me.drawername
                .MyTrnOption = BookingClgTrnOption.ClearingInput
                .Particulars = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0146")
                .TrnDate = Me.TrnDate
                If .IsValid(Nothing) = False Then
                    IsValid = False
                    ErrorStr = .ErrorStr
                    ' Runs only after a failed validation; the account lookup result only sets the
                    ' flag and does not change the False returned.
                    If mybAccounts.GetRecord(Me.Acno, Nothing, Nothing, Nothing, True, True) = False Then
                        Me.InValidAccount = True
                    End If
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            MybClearingTransactions = Nothing
            mybAccounts = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies a supervisor decision to every valid line of one batch. Each row gets the
    ''' supervisor, Authorised = 1 and the authorisation node. Reject sets Status to 9. Pass books
    ''' each row as a clearing transaction, or marks it Status 9 and InValid 1 if it fails
    ''' validation. The rows are then saved in one batch write. Any other value of intPassRej stamps
    ''' only the authorisation fields. An empty batch returns True without writing anything.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As TransactionPassRejectEnum, ByVal lgAuthoNode As Integer, ByVal lgBranchId As Integer, ByVal lgBatchId As Integer, ByVal lgSpr As Integer) As Boolean
        Dim MyClgTrn As bClearingTransactions
        Dim MydTrnClearingAscii As dTrnClearingAscii
        Dim rsValidList As DataTable
        Dim dr As DataRow
        Try
            PassReject = True
            MydTrnClearingAscii = New dTrnClearingAscii
            rsValidList = MydTrnClearingAscii.GetValidListByBatchId(lgBranchId, lgBatchId)
            If rsValidList.Rows.Count > 0 Then
                MyClgTrn = New bClearingTransactions
                ' One bClearingTransactions instance is reused for every row, so every field it
                ' reads is reassigned for each row.
                For Each dr In rsValidList.Rows
                    dr("Supervisor") = lgSpr
                    dr("Authorised") = 1
                    dr("AuthorisationNode") = lgAuthoNode
                    If intPassRej = TransactionPassRejectEnum.Reject Then
                        dr("Status") = 9
                    ElseIf intPassRej = TransactionPassRejectEnum.Pass Then
                        ' Take it Directly Transaction
                        With MyClgTrn
                            .BranchCode = dr("BranchCode")
                            .Acno = dr("Acno")
                            .ClgType = dr("ClgType")
                            .TrnDate = dr("TrnDate")
                            .ClgBranch = dr("ClgBranchCode")
                            ' Only the bank code is guarded against DBNull here; the other row
                            ' values are assigned directly.
                            .BankCode = IIf(IsDBNull(dr("ClgBankCode")), 0, dr("ClgBankCode"))
                            .ChequeDate = dr("ChequeDate")
                            .ChequeNumber = dr("ChequeNumber")
                            .Amount = dr("Amount")
                            .TrnType = TransactionTypeEnum.TransferDebit
                            .CrDr = TransactionNatureEnum.Debit
                            .VoucherType = VoucherTypesEnum.BuyDrafts
                            .VoucherTakenFrom = ModuleTypesEnum.Clearing_Input
                            .OperatorID = dr("Operator")
                            .EntryNode = dr("EntryNode")
                            .Supervisor = lgSpr
                            .AuthorisationNode = lgAuthoNode
                            .AuthorisationTime = Now
                            .Particulars = "Booking Through Ascii File, Batch Id:" & lgBatchId
                            .Authorised = AuthorisedEnum.Authorised
                            If .IsValid = True Then
                                ' Overwrites PassReject for each booked row, but the batch write
                                ' below overwrites it again, so the final result reflects only
                                ' that write.
                                PassReject = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                If PassReject Then
                                    RaiseEvent NotifyUser("Transaction Generated,Trans No # " & .TrnAuto)
                                End If
                            Else
                                dr.Item("Status") = 9
                                dr.Item("InValid") = 1
                            End If
                            ' Cleared after each row so the next row's booking and notification do
                            ' not reuse the previous transaction number.
                            .TrnAuto = 0
                        End With
                    End If
                Next dr
                ' Saves all modified rows (status, invalid flag and authorisation fields) in one
                ' data-layer call, whether the batch was passed or rejected.
                PassReject = MydTrnClearingAscii.InsertUpdateRecord(rsValidList)
                If Not PassReject Then
                    PassReject = False
                    ErrorStr = "Error Updating The Whole Batch" & Chr(13) & Chr(10)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        Finally
            rsValidList = Nothing
            MydTrnClearingAscii = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the valid lines of a batch, or Nothing instead of an empty table when there are
    ''' none.
    ''' </summary>
    Public Function GetValidListByBatchId(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer) As DataTable
        Dim MydTrnScroller As dTrnClearingAscii
        Dim rsRecord As DataTable
        Try
            MydTrnScroller = New dTrnClearingAscii
            rsRecord = MydTrnScroller.GetValidListByBatchId(lgBranchId, lgBatchId)
            If rsRecord.Rows.Count > 0 Then
                GetValidListByBatchId = rsRecord
            Else
                GetValidListByBatchId = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListByBatchId", g_modName)
        Finally
            MydTrnScroller = Nothing
            rsRecord = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same contract as GetValidListByBatchId, but returns the lines the data layer treats as
    ''' invalid.
    ''' </summary>
    Public Function GetInValidListByBatchId(ByVal lgBranchId As Integer, ByVal lgBatchId As Integer) As DataTable
        Dim MydTrnScroller As dTrnClearingAscii
        Dim rsRecord As DataTable
        Try
            MydTrnScroller = New dTrnClearingAscii
            rsRecord = MydTrnScroller.GetInValidListByBatchId(lgBranchId, lgBatchId)
            If rsRecord.Rows.Count > 0 Then
                GetInValidListByBatchId = rsRecord
            Else
                GetInValidListByBatchId = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInValidListByBatchId", g_modName)
        Finally
            MydTrnScroller = Nothing
            rsRecord = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's authorisation list for the branch, or Nothing when it is empty, so
    ''' callers must test for Nothing before reading Rows.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Dim MydTrnScroller As dTrnClearingAscii
        Dim rsRecord As DataTable
        Try
            MydTrnScroller = New dTrnClearingAscii
            rsRecord = MydTrnScroller.GetListForAuthorisation(lgBranchId)
            If rsRecord.Rows.Count > 0 Then
                GetListForAuthorisation = rsRecord
            Else
                GetListForAuthorisation = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            MydTrnScroller = Nothing
            rsRecord = Nothing
        End Try
    End Function

End Class
