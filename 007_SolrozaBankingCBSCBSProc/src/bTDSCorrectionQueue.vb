' Holds one row of a TDS correction queue table as typed properties and moves it between those
' properties and a DataTable supplied by dTDSCorrectionQueue. GetRecord or GetRecordByTDSAuto load
' the table into rsMain and, when it has a row, copy row 0 into the properties through
' FillProperties. InsertUpdateRecord works the other way: it makes sure rsMain holds a row, writes
' the properties into row 0 through FillRs and hands the table back to the data class to save.
' rsMain is the state that links the two directions, so a save in update mode after a load writes
' to the row that was loaded. Database nulls become 0, empty strings or DBNull.Value on load, and
' most zero or empty values turn back into nulls on save.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Every method catches any exception and rethrows the result of LANVOVEXError. Callers therefore
''' see failures as exceptions, and a False return means only that no row was found or that the data
''' class reported the save as not done.
''' </summary>
Public Class bTDSCorrectionQueue
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so rethrown errors identify this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTDSCorrectionQueue"

    ''' <summary>
    ''' Backing fields for the public properties. Each property is a plain get and set with no
    ''' validation or conversion of its own, so the zero-to-null mapping in FillRs is the only
    ''' transformation applied before saving.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Short
    ''' <summary>
    ''' Date values are typed Object so they can hold a date, DBNull.Value after a null column is
    ''' loaded, or Nothing when never set. FillRs passes DBNull.Value straight through and turns
    ''' Nothing into DBNull.Value for every date except TrnDate.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarProvisionDate As Object
    Private mvarDepositAmount As Decimal
    Private mvarDepositDate As Object
    Private mvarInterestRate As Decimal
    Private mvarInterestAmount As Decimal
    Private mvarITCode As Short
    Private mvarTaxRate As Decimal
    Private mvarTDSAmount As Decimal
    Private mvarTDSMaturityAmount As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarPaymentDate As Object
    Private mvarPaymentBank As String
    Private mvarPaymentBranch As String
    Private mvarPaymentRemark As String
    Private mvarPaymentOperator As Integer
    Private mvarPaymentSupervisor As Integer
    Private mvarReversalDate As Object
    Private mvarReversalAcno As Double
    Private mvarReversalRemark As String
    Private mvarReversalOperator As Integer
    Private mvarReversalSupervisor As Integer
    Private mvarReversalInd As Short
    Private mvarReversalTRNType As Short
    Private mvarCustNo As Integer
    Private mvarAccounting As Short
    Private mvarAuthorised As Short
    Private mvarDailyAuto As Integer
    Private mvarGovPayNode As Integer
    Private mvarPaymentMode As Short
    Private mvarOldReversalInd As Short
    Private mvarTDSOrgAutoNo As Integer
    ''' <summary>
    ''' Table last returned by the data class. FillProperties and FillRs both work only on its first
    ''' row, and InsertUpdateRecord treats Nothing here as a sign that no load has happened yet.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being written. FillRs sets it from rsMain.Rows(0), and InsertUpdateRecord sets it to a
    ''' newly created row.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Maps the Auto column. FillProperties reads it, but FillRs never writes it back, so a saved
    ''' row keeps whatever Auto value the table already holds.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property ProvisionDate() As Object
        Get
            ProvisionDate = mvarProvisionDate
        End Get
        Set(ByVal Value As Object)
            mvarProvisionDate = Value
        End Set
    End Property

    Public Property DepositAmount() As Decimal
        Get
            DepositAmount = mvarDepositAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarDepositAmount = Value
        End Set
    End Property

    Public Property DepositDate() As Object
        Get
            DepositDate = mvarDepositDate
        End Get
        Set(ByVal Value As Object)
            mvarDepositDate = Value
        End Set
    End Property

    Public Property InterestRate() As Decimal
        Get
            InterestRate = mvarInterestRate
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestRate = Value
        End Set
    End Property

    Public Property InterestAmount() As Decimal
        Get
            InterestAmount = mvarInterestAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestAmount = Value
        End Set
    End Property

    Public Property ITCode() As Short
        Get
            ITCode = mvarITCode
        End Get
        Set(ByVal Value As Short)
            mvarITCode = Value
        End Set
    End Property

    Public Property TaxRate() As Decimal
        Get
            TaxRate = mvarTaxRate
        End Get
        Set(ByVal Value As Decimal)
            mvarTaxRate = Value
        End Set
    End Property

    Public Property TDSAmount() As Decimal
        Get
            TDSAmount = mvarTDSAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSAmount = Value
        End Set
    End Property

    Public Property TDSMaturityAmount() As Decimal
        Get
            TDSMaturityAmount = mvarTDSMaturityAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTDSMaturityAmount = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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

    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal Value As Object)
            mvarPaymentDate = Value
        End Set
    End Property

    Public Property PaymentBank() As String
        Get
            PaymentBank = mvarPaymentBank
        End Get
        Set(ByVal Value As String)
            mvarPaymentBank = Value
        End Set
    End Property

    Public Property PaymentBranch() As String
        Get
            PaymentBranch = mvarPaymentBranch
        End Get
        Set(ByVal Value As String)
            mvarPaymentBranch = Value
        End Set
    End Property

    Public Property PaymentRemark() As String
        Get
            PaymentRemark = mvarPaymentRemark
        End Get
        Set(ByVal Value As String)
            mvarPaymentRemark = Value
        End Set
    End Property

    Public Property PaymentOperator() As Integer
        Get
            PaymentOperator = mvarPaymentOperator
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentOperator = Value
        End Set
    End Property

    Public Property PaymentSupervisor() As Integer
        Get
            PaymentSupervisor = mvarPaymentSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarPaymentSupervisor = Value
        End Set
    End Property

    Public Property ReversalDate() As Object
        Get
            ReversalDate = mvarReversalDate
        End Get
        Set(ByVal Value As Object)
            mvarReversalDate = Value
        End Set
    End Property

    Public Property ReversalAcno() As Double
        Get
            ReversalAcno = mvarReversalAcno
        End Get
        Set(ByVal Value As Double)
            mvarReversalAcno = Value
        End Set
    End Property

    Public Property ReversalRemark() As String
        Get
            ReversalRemark = mvarReversalRemark
        End Get
        Set(ByVal Value As String)
            mvarReversalRemark = Value
        End Set
    End Property

    Public Property ReversalOperator() As Integer
        Get
            ReversalOperator = mvarReversalOperator
        End Get
        Set(ByVal Value As Integer)
            mvarReversalOperator = Value
        End Set
    End Property

    Public Property ReversalSupervisor() As Integer
        Get
            ReversalSupervisor = mvarReversalSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarReversalSupervisor = Value
        End Set
    End Property

    Public Property ReversalInd() As Short
        Get
            ReversalInd = mvarReversalInd
        End Get
        Set(ByVal Value As Short)
            mvarReversalInd = Value
        End Set
    End Property

    Public Property ReversalTRNType() As Short
        Get
            ReversalTRNType = mvarReversalTRNType
        End Get
        Set(ByVal Value As Short)
            mvarReversalTRNType = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Accounting() As Short
        Get
            Accounting = mvarAccounting
        End Get
        Set(ByVal Value As Short)
            mvarAccounting = Value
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

    Public Property DailyAuto() As Integer
        Get
            DailyAuto = mvarDailyAuto
        End Get
        Set(ByVal Value As Integer)
            mvarDailyAuto = Value
        End Set
    End Property

    Public Property GovPayNode() As Integer
        Get
            GovPayNode = mvarGovPayNode
        End Get
        Set(ByVal Value As Integer)
            mvarGovPayNode = Value
        End Set
    End Property

    Public Property PaymentMode() As Short
        Get
            PaymentMode = mvarPaymentMode
        End Get
        Set(ByVal Value As Short)
            mvarPaymentMode = Value
        End Set
    End Property

    Public Property OldReversalInd() As Short
        Get
            OldReversalInd = mvarOldReversalInd
        End Get
        Set(ByVal Value As Short)
            mvarOldReversalInd = Value
        End Set
    End Property

    Public Property TDSOrgAutoNo() As Integer
        Get
            TDSOrgAutoNo = mvarTDSOrgAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarTDSOrgAutoNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so the table must have at least one row;
    ''' GetRecord and GetRecordByTDSAuto check this before calling. Numeric nulls become 0, string
    ''' nulls become empty strings and date nulls stay DBNull.Value, which is the form that FillRs
    ''' turns back into database nulls.
    ''' </summary>
    Private Sub FillProperties()
        Try

            ' IIf evaluates both branches and returns Object, so the column is always read and
            ' then converted to the property's type on assignment. A value that cannot convert,
            ' such as a Double too large for an Integer, raises an error that is caught and
            ' rethrown below.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            DepositNumber = IIf(IsDBNull(rsMain.Rows(0)("DepositNumber")), 0, rsMain.Rows(0)("DepositNumber"))
            ' Date columns keep DBNull.Value rather than taking a default date, so an empty date
            ' survives a load-and-save round trip unchanged.
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), DBNull.Value, rsMain.Rows(0)("TrnDate"))
            ProvisionDate = IIf(IsDBNull(rsMain.Rows(0)("ProvisionDate")), DBNull.Value, rsMain.Rows(0)("ProvisionDate"))
            DepositAmount = IIf(IsDBNull(rsMain.Rows(0)("DepositAmount")), 0, rsMain.Rows(0)("DepositAmount"))
            DepositDate = IIf(IsDBNull(rsMain.Rows(0)("DepositDate")), DBNull.Value, rsMain.Rows(0)("DepositDate"))
            InterestRate = IIf(IsDBNull(rsMain.Rows(0)("InterestRate")), 0, rsMain.Rows(0)("InterestRate"))
            InterestAmount = IIf(IsDBNull(rsMain.Rows(0)("InterestAmount")), 0, rsMain.Rows(0)("InterestAmount"))
            ITCode = IIf(IsDBNull(rsMain.Rows(0)("ITCode")), 0, rsMain.Rows(0)("ITCode"))
            TaxRate = IIf(IsDBNull(rsMain.Rows(0)("TaxRate")), 0, rsMain.Rows(0)("TaxRate"))
            TDSAmount = IIf(IsDBNull(rsMain.Rows(0)("TDSAmount")), 0, rsMain.Rows(0)("TDSAmount"))
            TDSMaturityAmount = IIf(IsDBNull(rsMain.Rows(0)("TDSMaturityAmount")), 0, rsMain.Rows(0)("TDSMaturityAmount"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
            PaymentDate = IIf(IsDBNull(rsMain.Rows(0)("PaymentDate")), DBNull.Value, rsMain.Rows(0)("PaymentDate"))
            ' A null string column becomes an empty string here, and FillRs turns an empty string
            ' back into DBNull. After a round trip, null text and empty text are therefore stored
            ' the same way.
            PaymentBank = IIf(IsDBNull(rsMain.Rows(0)("PaymentBank")), "", rsMain.Rows(0)("PaymentBank"))
            PaymentBranch = IIf(IsDBNull(rsMain.Rows(0)("PaymentBranch")), "", rsMain.Rows(0)("PaymentBranch"))
            PaymentRemark = IIf(IsDBNull(rsMain.Rows(0)("PaymentRemark")), "", rsMain.Rows(0)("PaymentRemark"))
            PaymentOperator = IIf(IsDBNull(rsMain.Rows(0)("PaymentOperator")), 0, rsMain.Rows(0)("PaymentOperator"))
            PaymentSupervisor = IIf(IsDBNull(rsMain.Rows(0)("PaymentSupervisor")), 0, rsMain.Rows(0)("PaymentSupervisor"))
            ReversalDate = IIf(IsDBNull(rsMain.Rows(0)("ReversalDate")), DBNull.Value, rsMain.Rows(0)("ReversalDate"))
            ReversalAcno = IIf(IsDBNull(rsMain.Rows(0)("ReversalAcno")), 0, rsMain.Rows(0)("ReversalAcno"))
            ReversalRemark = IIf(IsDBNull(rsMain.Rows(0)("ReversalRemark")), "", rsMain.Rows(0)("ReversalRemark"))
            ReversalOperator = IIf(IsDBNull(rsMain.Rows(0)("ReversalOperator")), 0, rsMain.Rows(0)("ReversalOperator"))
            ReversalSupervisor = IIf(IsDBNull(rsMain.Rows(0)("ReversalSupervisor")), 0, rsMain.Rows(0)("ReversalSupervisor"))
            ReversalInd = IIf(IsDBNull(rsMain.Rows(0)("ReversalInd")), 0, rsMain.Rows(0)("ReversalInd"))
            ReversalTRNType = IIf(IsDBNull(rsMain.Rows(0)("ReversalTRNType")), 0, rsMain.Rows(0)("ReversalTRNType"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0)("CustNo")), 0, rsMain.Rows(0)("CustNo"))
            Accounting = IIf(IsDBNull(rsMain.Rows(0)("Accounting")), 0, rsMain.Rows(0)("Accounting"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
            DailyAuto = IIf(IsDBNull(rsMain.Rows(0)("DailyAuto")), 0, rsMain.Rows(0)("DailyAuto"))
            GovPayNode = IIf(IsDBNull(rsMain.Rows(0)("GovPayNode")), 0, rsMain.Rows(0)("GovPayNode"))
            PaymentMode = IIf(IsDBNull(rsMain.Rows(0)("PaymentMode")), 0, rsMain.Rows(0)("PaymentMode"))
            OldReversalInd = IIf(IsDBNull(rsMain.Rows(0)("OldReversalInd")), 0, rsMain.Rows(0)("OldReversalInd"))
            TDSOrgAutoNo = IIf(IsDBNull(rsMain.Rows(0)("TDSOrgAutoNo")), 0, rsMain.Rows(0)("TDSOrgAutoNo"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, the reverse of FillProperties. Most numeric and
    ''' string properties treat 0 or an empty string as no value and store DBNull, so a real zero is
    ''' not kept: a TaxRate of 0 is saved as null and comes back as 0 on the next load.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' dr is reset to the table's first row here, so every assignment below goes to Rows(0)
            ' whatever row dr held before.
            dr = rsMain.Rows(0)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("DepositNumber") = IIf(DepositNumber = 0, DBNull.Value, DepositNumber)
            ' TrnDate is copied unchanged. A DBNull.Value from a load is stored as null, and an
            ' assigned date is stored as that date.
            dr("TrnDate") = TrnDate
            ' IsNothing is False for DBNull.Value, so a date loaded as null passes straight
            ' through. Only a date that was never assigned, and is still Nothing, is replaced
            ' here.
            dr("ProvisionDate") = IIf(IsNothing(ProvisionDate), DBNull.Value, ProvisionDate)
            dr("DepositAmount") = IIf(DepositAmount = 0, DBNull.Value, DepositAmount)
            ' DepositDate, unlike TrnDate, is converted to DBNull when it was never assigned.
            dr("DepositDate") = IIf(IsNothing(DepositDate), DBNull.Value, DepositDate)
            dr("InterestRate") = IIf(InterestRate = 0, DBNull.Value, InterestRate)
            dr("InterestAmount") = IIf(InterestAmount = 0, DBNull.Value, InterestAmount)
            dr("ITCode") = IIf(ITCode = 0, DBNull.Value, ITCode)
            dr("TaxRate") = IIf(TaxRate = 0, DBNull.Value, TaxRate)
            dr("TDSAmount") = IIf(TDSAmount = 0, DBNull.Value, TDSAmount)
            dr("TDSMaturityAmount") = IIf(TDSMaturityAmount = 0, DBNull.Value, TDSMaturityAmount)
            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("PaymentDate") = IIf(IsNothing(PaymentDate), DBNull.Value, PaymentDate)
            ' In Visual Basic, comparing strings with = treats Nothing as equal to an empty
            ' string, so a string that was never set is also saved as null.
            dr("PaymentBank") = IIf(PaymentBank = "", DBNull.Value, PaymentBank)
            dr("PaymentBranch") = IIf(PaymentBranch = "", DBNull.Value, PaymentBranch)
            dr("PaymentRemark") = IIf(PaymentRemark = "", DBNull.Value, PaymentRemark)
            dr("PaymentOperator") = IIf(PaymentOperator = 0, DBNull.Value, PaymentOperator)
            dr("PaymentSupervisor") = IIf(PaymentSupervisor = 0, DBNull.Value, PaymentSupervisor)
            dr("ReversalDate") = IIf(IsNothing(ReversalDate), DBNull.Value, ReversalDate)
            dr("ReversalAcno") = IIf(ReversalAcno = 0, DBNull.Value, ReversalAcno)
            dr("ReversalRemark") = IIf(ReversalRemark = "", DBNull.Value, ReversalRemark)
            dr("ReversalOperator") = IIf(ReversalOperator = 0, DBNull.Value, ReversalOperator)
            dr("ReversalSupervisor") = IIf(ReversalSupervisor = 0, DBNull.Value, ReversalSupervisor)
            dr("ReversalInd") = IIf(ReversalInd = 0, DBNull.Value, ReversalInd)
            dr("ReversalTRNType") = IIf(ReversalTRNType = 0, DBNull.Value, ReversalTRNType)
            dr("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
            dr("Accounting") = IIf(Accounting = 0, DBNull.Value, Accounting)
            ' Authorised is the only numeric field written without the zero-to-null mapping. A 0
            ' is stored as 0, and a null Authorised column that was loaded as 0 is saved as 0.
            dr("Authorised") = Authorised
            dr("DailyAuto") = IIf(DailyAuto = 0, DBNull.Value, DailyAuto)
            dr("GovPayNode") = IIf(GovPayNode = 0, DBNull.Value, GovPayNode)
            dr("PaymentMode") = IIf(PaymentMode = 0, DBNull.Value, PaymentMode)
            dr("OldReversalInd") = IIf(OldReversalInd = 0, DBNull.Value, OldReversalInd)
            dr("TDSOrgAutoNo") = IIf(TDSOrgAutoNo = 0, DBNull.Value, TDSOrgAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the row matching pAutoNo through dTDSCorrectionQueue.GetRecord and fills the
    ''' properties from it. Returns True only when at least one row came back. Otherwise the
    ''' function keeps its default False and leaves the properties unchanged, but rsMain is still
    ''' replaced by the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim mData As dTDSCorrectionQueue
        Try
            mData = New dTDSCorrectionQueue
            rsMain = mData.GetRecord(pAutoNo, Nothing)
            ' When several rows match, only the first is copied, because FillProperties reads
            ' Rows(0) alone.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' Drops the reference to the data object whether the load succeeded or failed.
            mData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works like GetRecord, but has the data class look up the row by pTDSAutoNo through its own
    ''' GetRecordByTDSAuto query. It handles an empty result the same way and replaces rsMain the
    ''' same way, so a later update-mode save writes to the table loaded here.
    ''' </summary>
    Public Function GetRecordByTDSAuto(ByVal pTDSAutoNo As Integer) As Boolean
        Dim mData As dTDSCorrectionQueue
        Try
            mData = New dTDSCorrectionQueue
            rsMain = mData.GetRecordByTDSAuto(pTDSAutoNo, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByTDSAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTDSAuto", g_modName)
        Finally
            mData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Saves the properties through dTDSCorrectionQueue.InsertUpdateRecord and returns whatever
    ''' that call reports. In insert mode, or when nothing has been loaded yet, it first fetches a
    ''' table with GetRecord(0) and appends a new row; otherwise it writes into the table left by
    ''' the last load. UpdateMode is passed ByRef but is only read here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim mData As dTDSCorrectionQueue
        Dim mRecordSaved As Boolean

        Try
            mData = New dTDSCorrectionQueue
            ' In any mode other than Insert, with rsMain already loaded, this block is skipped and
            ' the values go into the previously loaded row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) loads a table into rsMain so that NewRow can build a row with the
                ' same columns.
                GetRecord(0)
                dr = rsMain.NewRow
                ' Rows.Add gives the row the Added row state before FillRs sets its values.
                rsMain.Rows.Add(dr)
            End If
            ' If the last load found no rows and the mode is not mdAddNew, rsMain is empty and
            ' FillRs fails on Rows(0). The error is rethrown through LANVOVEXError.
            FillRs()
            ' The whole table is passed to the data class, not just the row, and the Boolean it
            ' returns is passed back to the caller unchanged.
            mRecordSaved = mData.InsertUpdateRecord(rsMain)

            Return mRecordSaved
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            mData = Nothing
        End Try
    End Function

End Class
