' Maps one card transaction detail row, linked to a header through HeaderAutoNo, between a
' DataTable row and typed properties. It also passes lists of detail rows straight through from
' the data layer. GetRecord loads a table by AutoNo into rsMain and copies row 0 into the mvar
' fields. InsertUpdateRecord copies the fields back into row 0 and sends the table to the lazily
' created dCardTrnDetailFile. rsMain is shared by these calls, so an update writes to the row the
' last GetRecord loaded. Reading turns DBNull into 0, "" or Nothing, and writing turns several
' zero or empty values back into DBNull, so the two fill methods must be changed together.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bCardTrnDetailFile
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name sent with every error rethrown through LANVOVEXError.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCardTrnDetailFile"
    ''' <summary>
    ''' Holds the table from the last GetRecord or from the insert setup; only Rows(0) is ever read
    ''' or written.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String
    Private __objDB As dCardTrnDetailFile
    ''' <summary>
    ''' Created on first access and kept for this instance, so GetRecord, InsertUpdateRecord,
    ''' GetList and GetListForVoucherPosting all share one data object.
    ''' </summary>
    Private ReadOnly Property objDB As dCardTrnDetailFile
        Get
            If IsNothing(__objDB) Then
                __objDB = New dCardTrnDetailFile
            End If
            Return __objDB
        End Get
    End Property
    ''' <summary>
    ''' FillProperties reads this from the row, but FillRs never writes it. Setting AutoNo therefore
    ''' does not change the saved row, and an update targets whatever row rsMain already holds.
    ''' </summary>
    Private mvarAutoNo As Integer
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Has no null handling in either direction: a DBNull HeaderAutoNo makes FillProperties throw,
    ''' and FillRs always writes the integer.
    ''' </summary>
    Private mvarHeaderAutoNo As Integer
    Public Property HeaderAutoNo() As Integer
        Get
            HeaderAutoNo = mvarHeaderAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarHeaderAutoNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing here stands for a database null. FillProperties sets Nothing for DBNull and FillRs
    ''' writes DBNull for Nothing, while an empty string is stored as an empty string.
    ''' </summary>
    Private mvarClientBranch As String
    Public Property ClientBranch() As String
        Get
            ClientBranch = mvarClientBranch
        End Get
        Set(ByVal Value As String)
            mvarClientBranch = Value
        End Set
    End Property
    Private mvarCounterBankAccount As Long
    Public Property CounterBankAccount() As Long
        Get
            CounterBankAccount = mvarCounterBankAccount
        End Get
        Set(ByVal Value As Long)
            mvarCounterBankAccount = Value
        End Set
    End Property
    Private mvarInstitutionNumber As Integer
    Public Property InstitutionNumber() As Integer
        Get
            InstitutionNumber = mvarInstitutionNumber
        End Get
        Set(ByVal Value As Integer)
            mvarInstitutionNumber = Value
        End Set
    End Property
    Private mvarAccountNumber As Long
    Public Property AccountNumber() As Long
        Get
            AccountNumber = mvarAccountNumber
        End Get
        Set(ByVal Value As Long)
            mvarAccountNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' RecordDate and TransactionDate are Object, while TrnDate, AuthorisedTime, ProcessDate and
    ''' ProcessTime are Date. All six pass through GetDateFromDB on read and GetDateForDB on write.
    ''' </summary>
    Private mvarRecordDate As Object
    Public Property RecordDate() As Object
        Get
            RecordDate = mvarRecordDate
        End Get
        Set(ByVal Value As Object)
            mvarRecordDate = Value
        End Set
    End Property
    Private mvarTransactionSlip As Long
    Public Property TransactionSlip() As Long
        Get
            TransactionSlip = mvarTransactionSlip
        End Get
        Set(ByVal Value As Long)
            mvarTransactionSlip = Value
        End Set
    End Property
    Private mvarAuthorizationNo As Integer
    Public Property AuthorizationNo() As Integer
        Get
            AuthorizationNo = mvarAuthorizationNo
        End Get
        Set(ByVal Value As Integer)
            mvarAuthorizationNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as a Long; a stored value that CLng cannot convert makes FillProperties throw through
    ''' its catch.
    ''' </summary>
    Private mvarCardNumber As Long
    Public Property CardNumber() As Long
        Get
            CardNumber = mvarCardNumber
        End Get
        Set(ByVal Value As Long)
            mvarCardNumber = Value
        End Set
    End Property
    Private mvarTransactionDate As Object
    Public Property TransactionDate() As Object
        Get
            TransactionDate = mvarTransactionDate
        End Get
        Set(ByVal Value As Object)
            mvarTransactionDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as a plain integer: null reads as 0, and 0 is written back as 0, not DBNull.
    ''' </summary>
    Private mvarDB_Cr_Indicator As Integer
    Public Property DB_Cr_Indicator() As Integer
        Get
            DB_Cr_Indicator = mvarDB_Cr_Indicator
        End Get
        Set(ByVal Value As Integer)
            mvarDB_Cr_Indicator = Value
        End Set
    End Property
    ''' <summary>
    ''' Merchant name, city and country are read with ToString, so DBNull becomes "" and is written
    ''' back as "" rather than as DBNull.
    ''' </summary>
    Private mvarMerchantName As String
    Public Property MerchantName() As String
        Get
            MerchantName = mvarMerchantName
        End Get
        Set(ByVal Value As String)
            mvarMerchantName = Value
        End Set
    End Property
    Private mvarMerchantCity As String
    Public Property MerchantCity() As String
        Get
            MerchantCity = mvarMerchantCity
        End Get
        Set(ByVal Value As String)
            mvarMerchantCity = Value
        End Set
    End Property
    Private mvarMerchantCountry As String
    Public Property MerchantCountry() As String
        Get
            MerchantCountry = mvarMerchantCountry
        End Get
        Set(ByVal Value As String)
            mvarMerchantCountry = Value
        End Set
    End Property
    Private mvarTransactionType As Integer
    Public Property TransactionType() As Integer
        Get
            TransactionType = mvarTransactionType
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionType = Value
        End Set
    End Property
    Private mvarTransactionClass As Integer
    Public Property TransactionClass() As Integer
        Get
            TransactionClass = mvarTransactionClass
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionClass = Value
        End Set
    End Property
    Private mvarTransactionCategory As Integer
    Public Property TransactionCategory() As Integer
        Get
            TransactionCategory = mvarTransactionCategory
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionCategory = Value
        End Set
    End Property
    Private mvarTransactionSource As Integer
    Public Property TransactionSource() As Integer
        Get
            TransactionSource = mvarTransactionSource
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionSource = Value
        End Set
    End Property
    ''' <summary>
    ''' Null amounts read as 0 and are written back as 0, so after a save a missing amount cannot be
    ''' told apart from a zero amount.
    ''' </summary>
    Private mvarTransactionAmount As Decimal
    Public Property TransactionAmount() As Decimal
        Get
            TransactionAmount = mvarTransactionAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTransactionAmount = Value
        End Set
    End Property
    Private mvarTransactionCurrency As Integer
    Public Property TransactionCurrency() As Integer
        Get
            TransactionCurrency = mvarTransactionCurrency
        End Get
        Set(ByVal Value As Integer)
            mvarTransactionCurrency = Value
        End Set
    End Property
    Private mvarAccountingAmount As Decimal
    Public Property AccountingAmount() As Decimal
        Get
            AccountingAmount = mvarAccountingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAccountingAmount = Value
        End Set
    End Property
    Private mvarAccountCurrency As Integer
    Public Property AccountCurrency() As Integer
        Get
            AccountCurrency = mvarAccountCurrency
        End Get
        Set(ByVal Value As Integer)
            mvarAccountCurrency = Value
        End Set
    End Property
    Private mvarScrollID As Integer
    Public Property ScrollID() As Integer
        Get
            ScrollID = mvarScrollID
        End Get
        Set(ByVal Value As Integer)
            mvarScrollID = Value
        End Set
    End Property
    Private mvarTDBatchNumber As Integer
    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property
    Private mvarTrnDate As Date
    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike IsProcessed, a Status of 0 is written as 0 rather than DBNull, although a null Status
    ''' still reads as 0.
    ''' </summary>
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Supervisor and AuthoNode read null as 0 but write 0 back as 0, not as DBNull.
    ''' </summary>
    Private mvarSupervisor As Integer
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Private mvarAuthoNode As Integer
    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property
    Private mvarAuthorisedTime As Date
    Public Property AuthorisedTime() As Date
        Get
            AuthorisedTime = mvarAuthorisedTime
        End Get
        Set(ByVal Value As Date)
            mvarAuthorisedTime = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty string here means no remarks: DBNull reads as "" and "" is written as DBNull.
    ''' Because Nothing = "" is True in Visual Basic, a Remarks of Nothing is also written as
    ''' DBNull.
    ''' </summary>
    Private mvarRemarks As String
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Zero is stored as DBNull rather than 0, so a row saved with IsProcessed = 0 reads back as 0
    ''' through the null branch. Any other value, such as 1, is written as is.
    ''' </summary>
    Private mvarIsProcessed As Short
    Public Property IsProcessed() As Short
        Get
            IsProcessed = mvarIsProcessed
        End Get
        Set(ByVal Value As Short)
            mvarIsProcessed = Value
        End Set
    End Property
    Private mvarProcessDate As Date
    Public Property ProcessDate() As Date
        Get
            ProcessDate = mvarProcessDate
        End Get
        Set(ByVal Value As Date)
            mvarProcessDate = Value
        End Set
    End Property
    ''' <summary>
    ''' ProcessBy, ProcessNode and AuditAuto follow the same rule as IsProcessed: 0 is written as
    ''' DBNull, and DBNull reads back as 0.
    ''' </summary>
    Private mvarProcessBy As Integer
    Public Property ProcessBy() As Integer
        Get
            ProcessBy = mvarProcessBy
        End Get
        Set(ByVal Value As Integer)
            mvarProcessBy = Value
        End Set
    End Property
    Private mvarProcessTime As Date
    Public Property ProcessTime() As Date
        Get
            ProcessTime = mvarProcessTime
        End Get
        Set(ByVal Value As Date)
            mvarProcessTime = Value
        End Set
    End Property
    Private mvarProcessNode As Integer
    Public Property ProcessNode() As Integer
        Get
            ProcessNode = mvarProcessNode
        End Get
        Set(ByVal Value As Integer)
            mvarProcessNode = Value
        End Set
    End Property
    Private mvarAuditAuto As Integer
    Public Property AuditAuto() As Integer
        Get
            AuditAuto = mvarAuditAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuditAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing when no table is loaded or it has no rows, leaving the current property values
    ''' in place.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Copies each column into its field and turns nullable columns into defaults. The column names
    ''' here must match those written in FillRs for a save and reload to round-trip.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' AutoNo and HeaderAutoNo have no DBNull check, so a null in either makes CInt throw,
            ' and the error surfaces through the catch as a LANVOVEXError.
            mvarAutoNo = CInt(dr.Item("AutoNo"))
            mvarHeaderAutoNo = CInt(dr.Item("HeaderAutoNo"))
            If dr.IsNull("ClientBranch") Then
                ' Nothing rather than "", so FillRs can write the null back unchanged.
                mvarClientBranch = Nothing
            Else
                mvarClientBranch = CStr(dr.Item("ClientBranch"))
            End If
            If dr.IsNull("CounterBankAccount") Then
                mvarCounterBankAccount = 0
            Else
                mvarCounterBankAccount = CLng(dr.Item("CounterBankAccount"))
            End If
            If dr.IsNull("InstitutionNumber") Then
                mvarInstitutionNumber = 0
            Else
                mvarInstitutionNumber = CInt(dr.Item("InstitutionNumber"))
            End If
            If dr.IsNull("AccountNumber") Then
                mvarAccountNumber = 0
            Else
                mvarAccountNumber = CLng(dr.Item("AccountNumber"))
            End If
            mvarRecordDate = GetDateFromDB(dr.Item("RecordDate"))
            If dr.IsNull("TransactionSlip") Then
                mvarTransactionSlip = 0
            Else
                mvarTransactionSlip = CLng(dr.Item("TransactionSlip"))
            End If
            If dr.IsNull("AuthorizationNo") Then
                mvarAuthorizationNo = 0
            Else
                mvarAuthorizationNo = CInt(dr.Item("AuthorizationNo"))
            End If
            If dr.IsNull("CardNumber") Then
                mvarCardNumber = 0
            Else
                mvarCardNumber = CLng(dr.Item("CardNumber"))
            End If
            mvarTransactionDate = GetDateFromDB(dr.Item("TransactionDate"))
            If dr.IsNull("DB_Cr_Indicator") Then
                mvarDB_Cr_Indicator = 0
            Else
                mvarDB_Cr_Indicator = CInt(dr.Item("DB_Cr_Indicator"))
            End If
            mvarMerchantName = dr.Item("MerchantName").ToString
            mvarMerchantCity = dr.Item("MerchantCity").ToString
            mvarMerchantCountry = dr.Item("MerchantCountry").ToString
            If dr.IsNull("TransactionType") Then
                mvarTransactionType = 0
            Else
                mvarTransactionType = CInt(dr.Item("TransactionType"))
            End If
            If dr.IsNull("TransactionClass") Then
                mvarTransactionClass = 0
            Else
                mvarTransactionClass = CInt(dr.Item("TransactionClass"))
            End If
            If dr.IsNull("TransactionCategory") Then
                mvarTransactionCategory = 0
            Else
                mvarTransactionCategory = CInt(dr.Item("TransactionCategory"))
            End If
            If dr.IsNull("TransactionSource") Then
                mvarTransactionSource = 0
            Else
                mvarTransactionSource = CInt(dr.Item("TransactionSource"))
            End If
            If dr.IsNull("TransactionAmount") Then
                mvarTransactionAmount = 0
            Else
                mvarTransactionAmount = CDec(dr.Item("TransactionAmount"))
            End If
            If dr.IsNull("TransactionCurrency") Then
                mvarTransactionCurrency = 0
            Else
                mvarTransactionCurrency = CInt(dr.Item("TransactionCurrency"))
            End If
            If dr.IsNull("AccountingAmount") Then
                mvarAccountingAmount = 0
            Else
                mvarAccountingAmount = CDec(dr.Item("AccountingAmount"))
            End If
            If dr.IsNull("AccountCurrency") Then
                mvarAccountCurrency = 0
            Else
                mvarAccountCurrency = CInt(dr.Item("AccountCurrency"))
            End If
            If dr.IsNull("ScrollID") Then
                mvarScrollID = 0
            Else
                mvarScrollID = CInt(dr.Item("ScrollID"))
            End If
            If dr.IsNull("TDBatchNumber") Then
                mvarTDBatchNumber = 0
            Else
                mvarTDBatchNumber = CInt(dr.Item("TDBatchNumber"))
            End If
            mvarTrnDate = GetDateFromDB(dr.Item("TrnDate"))
            If dr.IsNull("Status") Then
                mvarStatus = 0
            Else
                mvarStatus = CShort(dr.Item("Status"))
            End If
            If dr.IsNull("Supervisor") Then
                mvarSupervisor = 0
            Else
                mvarSupervisor = CInt(dr.Item("Supervisor"))
            End If
            If dr.IsNull("AuthoNode") Then
                mvarAuthoNode = 0
            Else
                mvarAuthoNode = CInt(dr.Item("AuthoNode"))
            End If
            mvarAuthorisedTime = GetDateFromDB(dr.Item("AuthorisedTime"))
            If dr.IsNull("Remarks") Then
                ' Null remarks become "", which FillRs turns back into DBNull on the next save.
                mvarRemarks = ""
            Else
                mvarRemarks = CStr(dr.Item("Remarks"))
            End If
            If dr.IsNull("IsProcessed") Then
                mvarIsProcessed = 0
            Else
                mvarIsProcessed = CShort(dr.Item("IsProcessed"))
            End If
            mvarProcessDate = GetDateFromDB(dr.Item("ProcessDate"))
            If dr.IsNull("ProcessBy") Then
                mvarProcessBy = 0
            Else
                mvarProcessBy = CInt(dr.Item("ProcessBy"))
            End If
            mvarProcessTime = GetDateFromDB(dr.Item("ProcessTime"))
            If dr.IsNull("ProcessNode") Then
                mvarProcessNode = 0
            Else
                mvarProcessNode = CInt(dr.Item("ProcessNode"))
            End If
            If dr.IsNull("AuditAuto") Then
                mvarAuditAuto = 0
            Else
                mvarAuditAuto = CInt(dr.Item("AuditAuto"))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes only into row 0. With no table or no rows it writes nothing, and InsertUpdateRecord
    ''' still passes the table on.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' AutoNo is not written, so the row keeps the key it already has. Every other column is
    ''' written, with DBNull where the rules below apply.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            dr.Item("HeaderAutoNo") = CInt(mvarHeaderAutoNo)
            ' IIf evaluates both arguments and returns Object. A ClientBranch of Nothing becomes
            ' DBNull, and any string, even "", is stored as that string.
            dr.Item("ClientBranch") = IIf(IsNothing(mvarClientBranch), DBNull.Value, mvarClientBranch)
            dr.Item("CounterBankAccount") = CLng(mvarCounterBankAccount)
            dr.Item("InstitutionNumber") = CInt(mvarInstitutionNumber)
            dr.Item("AccountNumber") = CLng(mvarAccountNumber)
            dr.Item("RecordDate") = GetDateForDB(mvarRecordDate)
            dr.Item("TransactionSlip") = CLng(mvarTransactionSlip)
            dr.Item("AuthorizationNo") = CInt(mvarAuthorizationNo)
            dr.Item("CardNumber") = CLng(mvarCardNumber)
            dr.Item("TransactionDate") = GetDateForDB(mvarTransactionDate)
            dr.Item("DB_Cr_Indicator") = CInt(mvarDB_Cr_Indicator)
            dr.Item("MerchantName") = mvarMerchantName
            dr.Item("MerchantCity") = mvarMerchantCity
            dr.Item("MerchantCountry") = mvarMerchantCountry
            dr.Item("TransactionType") = CInt(mvarTransactionType)
            dr.Item("TransactionClass") = CInt(mvarTransactionClass)
            dr.Item("TransactionCategory") = CInt(mvarTransactionCategory)
            dr.Item("TransactionSource") = CInt(mvarTransactionSource)
            dr.Item("TransactionAmount") = CDec(mvarTransactionAmount)
            dr.Item("TransactionCurrency") = CInt(mvarTransactionCurrency)
            dr.Item("AccountingAmount") = CDec(mvarAccountingAmount)
            dr.Item("AccountCurrency") = CInt(mvarAccountCurrency)
            dr.Item("ScrollID") = CInt(mvarScrollID)
            dr.Item("TDBatchNumber") = CInt(mvarTDBatchNumber)
            dr.Item("TrnDate") = GetDateForDB(mvarTrnDate)
            dr.Item("Status") = CShort(mvarStatus)
            dr.Item("Supervisor") = CInt(mvarSupervisor)
            dr.Item("AuthoNode") = CInt(mvarAuthoNode)
            dr.Item("AuthorisedTime") = GetDateForDB(mvarAuthorisedTime)
            ' Worked case: Remarks "" or Nothing writes DBNull; Remarks "late" writes "late".
            dr.Item("Remarks") = IIf(mvarRemarks = "", DBNull.Value, mvarRemarks)
            ' Worked case: IsProcessed 0 writes DBNull, and a later FillProperties turns it back
            ' into 0. IsProcessed 1 writes the boxed Short 1.
            dr.Item("IsProcessed") = IIf(mvarIsProcessed = 0, DBNull.Value, mvarIsProcessed)
            dr.Item("ProcessDate") = GetDateForDB(mvarProcessDate)
            ' Same zero-to-DBNull rule as IsProcessed, here for ProcessBy and on the lines below
            ' for ProcessNode and AuditAuto.
            dr.Item("ProcessBy") = IIf(mvarProcessBy = 0, DBNull.Value, mvarProcessBy)
            dr.Item("ProcessTime") = GetDateForDB(mvarProcessTime)
            dr.Item("ProcessNode") = IIf(mvarProcessNode = 0, DBNull.Value, mvarProcessNode)
            dr.Item("AuditAuto") = IIf(mvarAuditAuto = 0, DBNull.Value, mvarAuditAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False and sets ErrorStr when no row comes back. ErrorStr is never cleared, so it is
    ''' only meaningful right after a False result. Exceptions are rethrown through LANVOVEXError with
    ''' the method and module name.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Try
            rsMain = objDB.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If
            ' Reads only row 0, so any further rows the data object returns for this AutoNo are
            ' ignored.
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Insert mode loads a table from the data object so the new row gets its columns; update mode
    ''' edits the row from the last GetRecord in place. The result is whatever the data object's
    ''' InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' A new DataTable has no columns or rows. Update mode without a prior GetRecord
            ' therefore leaves FillRs nothing to write.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The Boolean result and any ErrorStr it sets are ignored; only the table it
                ' leaves in rsMain matters here.
                Call GetRecord(0)
                ' When the lookup for 0 returns no rows, this new row is Rows(0), the one FillRs
                ' fills.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            Call FillRs()
            InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                ' Reloading from row 0 makes the properties reflect the row after the save,
                ' including the AutoNo column, which FillRs does not write.
                Call FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data object's table unchanged. rsMain and the properties are not touched, so a
    ''' later InsertUpdateRecord still works on the last GetRecord row.
    ''' </summary>
    Public Function GetList(ByVal pHeaderAutoNo As Integer) As DataTable
        GetList = Nothing
        Try
            GetList = objDB.GetList(pHeaderAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' A pass-through to the data object's GetListForVoucherPosting, in the same way as GetList.
    ''' rsMain and the properties are left unchanged.
    ''' </summary>
    Public Function GetListForVoucherPosting(ByVal pHeaderAutoNo As Integer) As DataTable
        GetListForVoucherPosting = Nothing
        Try
            GetListForVoucherPosting = objDB.GetListForVoucherPosting(pHeaderAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForVoucherPosting", gModuleName)
        End Try
    End Function
End Class
