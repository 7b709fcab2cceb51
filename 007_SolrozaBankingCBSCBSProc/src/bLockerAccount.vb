' Loads, edits and saves a single locker account record held in a DataTable, and runs the locker
' allotment workflow on top of it. GetRecord fetches the account through the dLockerAccount data
' class, and FillProperties copies the first row into the properties. InsertUpdateRecord copies
' the properties back with FillRs and hands the same table to the data class. AllotLocker,
' PassLockerAllotment and RejectLockerAllotment each reload the account by number, then update the
' bLocker, bLockerKey and account records in a fixed sequence, adding business failures to
' ErrorStr and rethrowing exceptions through LANVOVEXError. GenerateLockerRentAppropriationToPL
' posts pairs of daily-transaction vouchers from a list of lockers, and the remaining methods pass
' their calls straight to data classes.
Imports Solroza.Banking.CBS.Enums.EnumClass


''' <summary>
''' Business object for one locker account. Its state is the set of mvar fields plus the rsMain
''' table they were loaded from, so any method that calls GetRecord replaces both the fields and the
''' table.
''' </summary>
Public Class bLockerAccount
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Module name passed to LANVOVEXError in every catch block, so that rethrown exceptions carry
    ''' this class name with the method name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLockerAccount"
    ''' <summary>
    ''' Accumulates business messages from the allotment methods, each followed by "|". AllotLocker
    ''' and the other workflow methods clear it at the start, so it holds only the messages of the
    ''' latest call.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Account status codes. They are stored in a Short field and compared against this enum in
    ''' AllotLocker, so the numeric values must match what the data layer stores.
    ''' </summary>
    Public Enum eLockerAcStatus
        eOperative = 1
        eInOperative = 2
        eAlloted = 6
        eSurrundered = 9
        eFreezed = 7
    End Enum
    ''' <summary>
    ''' Set on the first Dispose call so that a second call skips the cleanup.
    ''' </summary>
    Private disposed As Boolean = False
    Private mvarBranchCode As Integer 'local copy
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Private mvarAcno As Double 'local copy
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property
    Private mvarParticulars As String 'local copy
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
        End Set
    End Property
    Private mvarOperationMode As Short 'local copy
    Public Property OperationMode() As Short
        Get
            OperationMode = mvarOperationMode
        End Get
        Set(ByVal value As Short)
            mvarOperationMode = value
        End Set
    End Property
    ''' <summary>
    ''' Backing field for Status is a Short, while the property is typed as eLockerAcStatus, so each
    ''' get and set converts between the enum and its numeric value.
    ''' </summary>
    Private mvarStatus As Short 'local copy
    Public Property Status() As bLockerAccount.eLockerAcStatus
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As bLockerAccount.eLockerAcStatus)
            mvarStatus = value
        End Set
    End Property
    Private mvarRefAcNo As Double 'local copy
    Public Property RefAcNo() As Double
        Get
            RefAcNo = mvarRefAcNo
        End Get
        Set(ByVal value As Double)
            mvarRefAcNo = value
        End Set
    End Property
    Private mvarRefDepNo As Short 'local copy
    Public Property RefDepNo() As Short
        Get
            RefDepNo = mvarRefDepNo
        End Get
        Set(ByVal value As Short)
            mvarRefDepNo = value
        End Set
    End Property
    Private mvarDepositAmount As Decimal 'local copy
    Public Property DepositAmount() As Decimal
        Get
            DepositAmount = mvarDepositAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDepositAmount = value
        End Set
    End Property
    Private mvarFreezing As Short 'local copy
    Public Property Freezing() As Short
        Get
            Freezing = mvarFreezing
        End Get
        Set(ByVal value As Short)
            mvarFreezing = value
        End Set
    End Property
    Private mvarPassword As String 'local copy
    Public Property Password() As String
        Get
            Password = mvarPassword
        End Get
        Set(ByVal value As String)
            mvarPassword = value
        End Set
    End Property
    Private mvarLockerType As String 'local copy
    Public Property LockerType() As String
        Get
            LockerType = mvarLockerType
        End Get
        Set(ByVal value As String)
            mvarLockerType = value
        End Set
    End Property
    Private mvarLockerNumber As Integer 'local copy
    Public Property LockerNumber() As Integer
        Get
            LockerNumber = mvarLockerNumber
        End Get
        Set(ByVal value As Integer)
            mvarLockerNumber = value
        End Set
    End Property
    Private mvarPeriod As Short 'local copy
    Public Property Period() As Short
        Get
            Period = mvarPeriod
        End Get
        Set(ByVal value As Short)
            mvarPeriod = value
        End Set
    End Property
    Private mvarLockerRent As Decimal 'local copy
    Public Property LockerRent() As Decimal
        Get
            LockerRent = mvarLockerRent
        End Get
        Set(ByVal value As Decimal)
            mvarLockerRent = value
        End Set
    End Property
    ''' <summary>
    ''' Date fields are typed Object so they can hold DBNull.Value as well as a date. FillRs writes
    ''' any value that is not a date as a database null.
    ''' </summary>
    Private mvarRentPaidDate As Object 'local copy
    Public Property RentPaidDate() As Object
        Get
            RentPaidDate = mvarRentPaidDate
        End Get
        Set(ByVal value As Object)
            mvarRentPaidDate = value
        End Set
    End Property
    Private mvarDueDate As Object 'local copy
    Public Property DueDate() As Object
        Get
            DueDate = mvarDueDate
        End Get
        Set(ByVal value As Object)
            mvarDueDate = value
        End Set
    End Property
    Private mvarLastOperationDate As Object 'local copy
    Public Property LastOperationDate() As Object
        Get
            LastOperationDate = mvarLastOperationDate
        End Get
        Set(ByVal value As Object)
            mvarLastOperationDate = value
        End Set
    End Property
    Private mvarLastOperationName As String 'local copy
    Public Property LastOperationName() As String
        Get
            LastOperationName = mvarLastOperationName
        End Get
        Set(ByVal value As String)
            mvarLastOperationName = value
        End Set
    End Property
    Private mvarAppropriationAmount As Decimal 'local copy
    Public Property AppropriationAmount() As Decimal
        Get
            AppropriationAmount = mvarAppropriationAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAppropriationAmount = value
        End Set
    End Property
    Private mvarAppropriationDate As Object 'local copy
    Public Property AppropriationDate() As Object
        Get
            AppropriationDate = mvarAppropriationDate
        End Get
        Set(ByVal value As Object)
            mvarAppropriationDate = value
        End Set
    End Property
    ''' <summary>
    ''' Joint is written to the row as is in FillRs, with no zero-to-null mapping, so a value of 0
    ''' is saved as 0 and not as null.
    ''' </summary>
    Private mvarJoint As Short
    Public Property Joint() As Short
        Get
            Joint = mvarJoint
        End Get
        Set(ByVal value As Short)
            mvarJoint = value
        End Set
    End Property
    Private mvarClosingDate As Object
    Public Property ClosingDate() As Object
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal value As Object)
            mvarClosingDate = value
        End Set
    End Property
    Private mvarOprAllowWithoutRent As Short 'local copy
    Public Property OprAllowWithoutRent() As Short
        Get
            OprAllowWithoutRent = mvarOprAllowWithoutRent
        End Get
        Set(ByVal value As Short)
            mvarOprAllowWithoutRent = value
        End Set
    End Property
    Private mvarOprStopMarkDate As Object 'local copy
    Public Property OprStopMarkDate() As Object
        Get
            OprStopMarkDate = mvarOprStopMarkDate
        End Get
        Set(ByVal value As Object)
            mvarOprStopMarkDate = value
        End Set
    End Property
    Private mvarOprStopUnMarkDate As Object 'local copy
    Public Property OprStopUnMarkDate() As Object
        Get
            OprStopUnMarkDate = mvarOprStopUnMarkDate
        End Get
        Set(ByVal value As Object)
            mvarOprStopUnMarkDate = value
        End Set
    End Property
    Private mvarFreezUnFreezDate As Object 'local copy
    Public Property FreezUnFreezDate() As Object
        Get
            FreezUnFreezDate = mvarFreezUnFreezDate
        End Get
        Set(ByVal value As Object)
            mvarFreezUnFreezDate = value
        End Set
    End Property
    Private mvarFreezUnFreezReason As String 'local copy
    Public Property FreezUnFreezReason() As String
        Get
            FreezUnFreezReason = mvarFreezUnFreezReason
        End Get
        Set(ByVal value As String)
            mvarFreezUnFreezReason = value
        End Set
    End Property
    Private mvarOldStatus As Short 'local copy
    Public Property OldStatus() As Short
        Get
            OldStatus = mvarOldStatus
        End Get
        Set(ByVal value As Short)
            mvarOldStatus = value
        End Set
    End Property
    Private mvarFreezeAutho As Short 'local copy
    Public Property FreezeAutho() As Short
        Get
            FreezeAutho = mvarFreezeAutho
        End Get
        Set(ByVal value As Short)
            mvarFreezeAutho = value
        End Set
    End Property
    Private mvarFreezeNode As Integer 'local copy
    Public Property FreezeNode() As Integer
        Get
            FreezeNode = mvarFreezeNode
        End Get
        Set(ByVal value As Integer)
            mvarFreezeNode = value
        End Set
    End Property
    Private mvarFreezeOpr As Integer 'local copy
    Public Property FreezeOpr() As Integer
        Get
            FreezeOpr = mvarFreezeOpr
        End Get
        Set(ByVal value As Integer)
            mvarFreezeOpr = value
        End Set
    End Property
    Private mvarFreezeSpr As Integer 'local copy
    Public Property FreezeSpr() As Integer
        Get
            FreezeSpr = mvarFreezeSpr
        End Get
        Set(ByVal value As Integer)
            mvarFreezeSpr = value
        End Set
    End Property
    Private mvarFreezeAuthoNode As Integer 'local copy
    Public Property FreezeAuthoNode() As Integer
        Get
            FreezeAuthoNode = mvarFreezeAuthoNode
        End Get
        Set(ByVal value As Integer)
            mvarFreezeAuthoNode = value
        End Set
    End Property
    Private mvarUNFreezeAutho As Short 'local copy
    Public Property UNFreezeAutho() As Short
        Get
            UNFreezeAutho = mvarUNFreezeAutho
        End Get
        Set(ByVal value As Short)
            mvarUNFreezeAutho = value
        End Set
    End Property
    Private mvarUnFreezeNode As Integer 'local copy
    Public Property UNFreezeNode() As Integer
        Get
            UNFreezeNode = mvarUnFreezeNode
        End Get
        Set(ByVal value As Integer)
            mvarUnFreezeNode = value
        End Set
    End Property
    Private mvarUnFreezeOpr As Integer 'local copy
    Public Property UNFreezeOpr() As Integer
        Get
            UNFreezeOpr = mvarUnFreezeOpr
        End Get
        Set(ByVal value As Integer)
            mvarUnFreezeOpr = value
        End Set
    End Property
    Private mvarUnFreezeSpr As Integer 'local copy
    Public Property UNFreezeSpr() As Integer
        Get
            UNFreezeSpr = mvarUnFreezeSpr
        End Get
        Set(ByVal value As Integer)
            mvarUnFreezeSpr = value
        End Set
    End Property
    Private mvarUNFreezeAuthoNode As Integer 'local copy
    Public Property UNFreezeAuthoNode() As Integer
        Get
            UNFreezeAuthoNode = mvarUNFreezeAuthoNode
        End Get
        Set(ByVal value As Integer)
            mvarUNFreezeAuthoNode = value
        End Set
    End Property
    ''' <summary>
    ''' ExpiryDate is a real Date rather than Object, so it cannot hold DBNull. It is converted by
    ''' GetDateFromDB and GetDateForDB instead of by the IIf pattern.
    ''' </summary>
    Private mvarExpiryDate As Date 'local copy
    Public Property ExpiryDate() As Date
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal value As Date)
            mvarExpiryDate = value
        End Set
    End Property
    Private mvarAdditionalOpr As Short 'local copy
    Public Property AdditionalOpr() As Short
        Get
            AdditionalOpr = mvarAdditionalOpr
        End Get
        Set(ByVal value As Short)
            mvarAdditionalOpr = value
        End Set
    End Property
    ''' <summary>
    ''' rsMain is the table last returned by the data class, and dr is the row that FillRs writes
    ''' into. Both persist between calls, so InsertUpdateRecord in Update mode saves over whatever
    ''' record GetRecord last loaded.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Database nulls become 0 for numbers, "" for
    ''' strings and DBNull.Value for the Object date fields. The caller must make sure the table has
    ''' at least one row, because Rows(0) throws on an empty table.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' IIf evaluates both branches before it chooses one, so each column is read twice. The
            ' chosen value is then converted to the property's type by implicit conversion.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
            Particulars = IIf(IsDBNull(rsMain.Rows(0).Item("Particulars")), "", rsMain.Rows(0).Item("Particulars"))
            OperationMode = IIf(IsDBNull(rsMain.Rows(0).Item("OperationMode")), 0, rsMain.Rows(0).Item("OperationMode"))
            ' A null Status becomes 0, which is not a member of eLockerAcStatus. AllotLocker
            ' treats that value as "not operative".
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            RefAcNo = IIf(IsDBNull(rsMain.Rows(0).Item("RefAcNo")), 0, rsMain.Rows(0).Item("RefAcNo"))
            RefDepNo = IIf(IsDBNull(rsMain.Rows(0).Item("RefDepNo")), 0, rsMain.Rows(0).Item("RefDepNo"))
            DepositAmount = IIf(IsDBNull(rsMain.Rows(0).Item("DepositAmount")), 0, rsMain.Rows(0).Item("DepositAmount"))
            Freezing = IIf(IsDBNull(rsMain.Rows(0).Item("Freezing")), 0, rsMain.Rows(0).Item("Freezing"))
            Password = IIf(IsDBNull(rsMain.Rows(0).Item("Password")), "", rsMain.Rows(0).Item("Password"))
            LockerType = IIf(IsDBNull(rsMain.Rows(0).Item("LockerType")), "", rsMain.Rows(0).Item("LockerType"))
            LockerNumber = IIf(IsDBNull(rsMain.Rows(0).Item("LockerNumber")), 0, rsMain.Rows(0).Item("LockerNumber"))
            Period = IIf(IsDBNull(rsMain.Rows(0).Item("Period")), 0, rsMain.Rows(0).Item("Period"))
            LockerRent = IIf(IsDBNull(rsMain.Rows(0).Item("LockerRent")), 0, rsMain.Rows(0).Item("LockerRent"))
            ' A null date stays DBNull.Value rather than Nothing, so code that reads these
            ' properties must test for DBNull.
            RentPaidDate = IIf(IsDBNull(rsMain.Rows(0).Item("RentPaidDate")), System.DBNull.Value, rsMain.Rows(0).Item("RentPaidDate"))
            DueDate = IIf(IsDBNull(rsMain.Rows(0).Item("DueDate")), System.DBNull.Value, rsMain.Rows(0).Item("DueDate"))
            LastOperationDate = IIf(IsDBNull(rsMain.Rows(0).Item("LastOperationDate")), System.DBNull.Value, rsMain.Rows(0).Item("LastOperationDate"))
            LastOperationName = IIf(IsDBNull(rsMain.Rows(0).Item("LastOperationName")), "", rsMain.Rows(0).Item("LastOperationName"))
            AppropriationAmount = IIf(IsDBNull(rsMain.Rows(0).Item("AppropriationAmount")), 0, rsMain.Rows(0).Item("AppropriationAmount"))
            AppropriationDate = IIf(IsDBNull(rsMain.Rows(0).Item("AppropriationDate")), System.DBNull.Value, rsMain.Rows(0).Item("AppropriationDate"))
            ' Joint is assigned to its field directly. The Joint property setter has no extra
            ' logic, so the result is the same as using the setter.
            mvarJoint = IIf(IsDBNull(rsMain.Rows(0).Item("Joint")), 0, rsMain.Rows(0).Item("Joint"))
            OprAllowWithoutRent = IIf(IsDBNull(rsMain.Rows(0).Item("OprAllowWithoutRent")), 0, rsMain.Rows(0).Item("OprAllowWithoutRent"))
            FreezUnFreezDate = IIf(IsDBNull(rsMain.Rows(0).Item("FreezUnFreezDate")), System.DBNull.Value, rsMain.Rows(0).Item("FreezUnFreezDate"))
            FreezUnFreezReason = IIf(IsDBNull(rsMain.Rows(0).Item("FreezUnFreezReason")), "", rsMain.Rows(0).Item("FreezUnFreezReason"))
            OldStatus = IIf(IsDBNull(rsMain.Rows(0).Item("OldStatus")), 0, rsMain.Rows(0).Item("OldStatus"))
            FreezeAutho = IIf(IsDBNull(rsMain.Rows(0).Item("FreezeAutho")), 0, rsMain.Rows(0).Item("FreezeAutho"))
            FreezeNode = IIf(IsDBNull(rsMain.Rows(0).Item("FreezeNode")), 0, rsMain.Rows(0).Item("FreezeNode"))
            FreezeOpr = IIf(IsDBNull(rsMain.Rows(0).Item("FreezeOpr")), 0, rsMain.Rows(0).Item("FreezeOpr"))
            FreezeSpr = IIf(IsDBNull(rsMain.Rows(0).Item("FreezeSpr")), 0, rsMain.Rows(0).Item("FreezeSpr"))
            FreezeAuthoNode = IIf(IsDBNull(rsMain.Rows(0).Item("FreezeAuthoNode")), 0, rsMain.Rows(0).Item("FreezeAuthoNode"))
            UNFreezeAutho = IIf(IsDBNull(rsMain.Rows(0).Item("UNFreezeAutho")), 0, rsMain.Rows(0).Item("UNFreezeAutho"))
            UNFreezeNode = IIf(IsDBNull(rsMain.Rows(0).Item("UNFreezeNode")), 0, rsMain.Rows(0).Item("UNFreezeNode"))
            UNFreezeOpr = IIf(IsDBNull(rsMain.Rows(0).Item("UNFreezeOpr")), 0, rsMain.Rows(0).Item("UNFreezeOpr"))
            UNFreezeSpr = IIf(IsDBNull(rsMain.Rows(0).Item("UNFreezeSpr")), 0, rsMain.Rows(0).Item("UNFreezeSpr"))
            UNFreezeAuthoNode = IIf(IsDBNull(rsMain.Rows(0).Item("UNFreezeAuthoNode")), 0, rsMain.Rows(0).Item("UNFreezeAuthoNode"))
            ' ExpiryDate goes through GetDateFromDB because a Date property cannot take DBNull.
            ExpiryDate = GetDateFromDB(rsMain.Rows(0).Item("ExpiryDate"))
            AdditionalOpr = IIf(IsDBNull(rsMain.Rows(0).Item("AdditionalOpr")), 0, rsMain.Rows(0).Item("AdditionalOpr"))
            ClosingDate = IIf(IsDBNull(rsMain.Rows(0).Item("ClosingDate")), System.DBNull.Value, rsMain.Rows(0).Item("ClosingDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties back into row 0 of rsMain. This is the reverse of FillProperties: 0
    ''' and "" become database null, and date fields become null unless IsDate accepts them. A round
    ''' trip therefore stores a stored 0 or empty string back as null.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' The target is always Rows(0). After InsertUpdateRecord appends a new row, that row
            ' is Rows(0) only when the table it was added to was empty.
            dr = rsMain.Rows(0)
            ' For example, a BranchCode of 0 is written as DBNull.Value and a BranchCode of 12 is
            ' written as 12. On the next load, FillProperties turns the null back into 0.
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
            dr("OperationMode") = IIf(OperationMode = 0, System.DBNull.Value, OperationMode)
            dr("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            dr("RefAcNo") = IIf(RefAcNo = 0, System.DBNull.Value, RefAcNo)
            dr("RefDepNo") = IIf(RefDepNo = 0, System.DBNull.Value, RefDepNo)
            dr("DepositAmount") = IIf(DepositAmount = 0, System.DBNull.Value, DepositAmount)
            dr("Freezing") = IIf(Freezing = 0, System.DBNull.Value, Freezing)
            dr("Password") = IIf(Password = "", System.DBNull.Value, Password)
            dr("LockerType") = IIf(LockerType = "", System.DBNull.Value, LockerType)
            dr("LockerNumber") = IIf(LockerNumber = 0, System.DBNull.Value, LockerNumber)
            dr("Period") = IIf(Period = 0, System.DBNull.Value, Period)
            dr("LockerRent") = IIf(LockerRent = 0, System.DBNull.Value, LockerRent)
            ' IsDate is true for Date values and for strings that parse as dates. DBNull and
            ' Nothing both fail the test, so they are stored as null.
            dr("RentPaidDate") = IIf(IsDate(RentPaidDate), RentPaidDate, System.DBNull.Value)
            dr("DueDate") = IIf(IsDate(DueDate), DueDate, System.DBNull.Value)
            dr("LastOperationDate") = IIf(IsDate(LastOperationDate), LastOperationDate, System.DBNull.Value)
            dr("LastOperationName") = IIf(LastOperationName = "", System.DBNull.Value, LastOperationName)
            dr("AppropriationAmount") = IIf(AppropriationAmount = 0, System.DBNull.Value, AppropriationAmount)
            dr("AppropriationDate") = IIf(IsDate(AppropriationDate), AppropriationDate, System.DBNull.Value)
            ' The value is written without the zero check used for the other numeric columns.
            dr("Joint") = mvarJoint
            dr("ClosingDate") = IIf(IsDate(ClosingDate), ClosingDate, System.DBNull.Value)
            dr("OprAllowWithoutRent") = IIf(OprAllowWithoutRent = 0, System.DBNull.Value, OprAllowWithoutRent)
            dr("FreezUnFreezDate") = IIf(IsDate(FreezUnFreezDate), FreezUnFreezDate, System.DBNull.Value)
            dr("FreezUnFreezReason") = IIf(FreezUnFreezReason = "", System.DBNull.Value, FreezUnFreezReason)
            dr("OldStatus") = IIf(OldStatus = 0, System.DBNull.Value, OldStatus)
            dr("FreezeAutho") = IIf(FreezeAutho = 0, System.DBNull.Value, FreezeAutho)
            dr("FreezeNode") = IIf(FreezeNode = 0, System.DBNull.Value, FreezeNode)
            dr("FreezeOpr") = IIf(FreezeOpr = 0, System.DBNull.Value, FreezeOpr)
            dr("FreezeSpr") = IIf(FreezeSpr = 0, System.DBNull.Value, FreezeSpr)
            dr("FreezeAuthoNode") = IIf(FreezeAuthoNode = 0, System.DBNull.Value, FreezeAuthoNode)
            dr("UNFreezeAutho") = IIf(UNFreezeAutho = 0, System.DBNull.Value, UNFreezeAutho)
            dr("UNFreezeNode") = IIf(UNFreezeNode = 0, System.DBNull.Value, UNFreezeNode)
            dr("UNFreezeOpr") = IIf(UNFreezeOpr = 0, System.DBNull.Value, UNFreezeOpr)
            dr("UNFreezeSpr") = IIf(UNFreezeSpr = 0, System.DBNull.Value, UNFreezeSpr)
            dr("UNFreezeAuthoNode") = IIf(UNFreezeAuthoNode = 0, System.DBNull.Value, UNFreezeAuthoNode)
            ' ExpiryDate is converted for storage by GetDateForDB instead of the IsDate test used
            ' for the Object dates.
            dr("ExpiryDate") = GetDateForDB(ExpiryDate)
            dr("AdditionalOpr") = IIf(AdditionalOpr = 0, System.DBNull.Value, AdditionalOpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the account with number pAcNo into rsMain and, when at least one row comes back, fills
    ''' the properties from the first row. It returns False when no rows come back. In that case
    ''' rsMain still holds the empty table and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double) As Boolean
        Const cFnName As String = "GetRecord"
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerAccount
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerAccount
            ' The table is assigned even when it is empty. InsertUpdateRecord relies on this to
            ' get a table to append a new row to.
            rsMain = objData.GetRecord(pAcNo)
            ' Rows.Count is converted implicitly to Boolean, so any non-zero count counts as
            ' found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties. In Insert mode, or when nothing has been loaded yet, it first
    ''' gets a table through GetRecord(0) and appends a new row. In Update mode it writes over the
    ''' row already loaded. The data class's return value is passed straight back.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cFnName As String = "InsertUpdateRecord"
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerAccount
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerAccount
            ' The Or operator evaluates both sides. That is harmless here, because neither side
            ' has side effects.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord runs FillProperties if account 0 returns a row, and that would replace
                ' the properties about to be written. The table it leaves in rsMain provides the
                ' columns for NewRow.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' FillRs must run after the row is added, because it writes into Rows(0).
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a "|"-terminated list of people linked to the account: the account name first, then
    ''' the joint holders, then the power-of-attorney holders. For example, account name A, joint
    ''' names "B|C" and no attorneys give "A|B|C|".
    ''' </summary>
    Public Function GetAuthorisedPersonsList(ByVal pAcNo As Double) As String
        Const FnName As String = "GetAuthorisedPersonsList"
        Dim clsJoint As bJointNames = Nothing
        Dim clsPowerAttorney As bPowerOfAttorney = New bPowerOfAttorney()
        Try
            ' Every name, including this first one, is followed by a separator, so the result
            ' always ends in "|".
            GetAuthorisedPersonsList = gAccountName(pAcNo) & "|"
            clsJoint = New bJointNames
            ' GetStrings is given "^" and "|" with each list, and its result is split on "|"
            ' below.
            Dim mJointNames As String = GetStrings(clsJoint.GetList(pAcNo), "^", "|")
            Dim mPOANames As String = GetStrings(clsPowerAttorney.GetList(pAcNo), "^", "|")
            Dim i As Int16
            Dim ArrNames As Object
            ' Trim guards against a list made only of blanks, which would otherwise add an empty
            ' entry followed by "|".
            If Trim(mJointNames) <> "" Then
                ArrNames = Split(mJointNames, "|")
                For i = 0 To UBound(ArrNames)
                    GetAuthorisedPersonsList = GetAuthorisedPersonsList & ArrNames(i) & "|"
                Next
            End If
            If Trim(mPOANames) <> "" Then
                ArrNames = Split(mPOANames, "|")
                For i = 0 To UBound(ArrNames)
                    GetAuthorisedPersonsList = GetAuthorisedPersonsList & ArrNames(i) & "|"
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, FnName, g_modName)
        Finally
            clsJoint = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Allots a vacant locker to an existing locker account. Each record is saved before the next
    ''' check runs, so a later failure leaves the earlier saves in place. Business failures return
    ''' False with a message in ErrorStr, and exceptions are rethrown through LANVOVEXError.
    ''' </summary>
    Function AllotLocker(ByVal pBranchId As Integer, ByVal pLocAcNo As Double, ByVal pLockerType As String, ByVal pLockerNo As Short, ByVal pRentAmt As Decimal, ByVal pPeriodMonth As Short, ByRef pOperatorID As Integer, Optional ByVal pRentPaidDate As Object = Nothing, Optional ByVal pRentDueDate As Object = Nothing, Optional ByVal pExpiryDate As Object = Nothing) As Boolean
        Const myFuncName As String = "AllotLocker"
        Dim clslocker As bLocker
        Dim ldate As Object
        Dim clsLockerKey As bLockerKey
        Try
            ' ErrorStr is cleared here, and every later failure appends to it with a trailing "|".
            Me.ErrorStr = ""
            clslocker = New bLocker
            ' The account must already exist. GetRecord also loads its properties, which the
            ' status checks below read.
            If Not GetRecord(pLocAcNo) Then
                Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1051") & "|"
                Exit Function
            End If
            ' An account that already holds an allotted locker is refused, and the message reports
            ' the current locker type and number.
            If Me.Status = eLockerAcStatus.eAlloted Then
                Me.ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1061"), LockerType, LockerNumber) & "|"
                Exit Function
            End If
            ' Any status other than operative, including 0 from a null column, resets the account
            ' to an operative record with no locker details and saves it in Insert mode before the
            ' allotment continues.
            If Me.Status <> eLockerAcStatus.eOperative Then
                Me.Status = eLockerAcStatus.eOperative
                Me.LastOperationName = ""
                Me.LockerNumber = 0
                Me.LockerRent = 0.0
                Me.LockerType = 0
                Me.OperationMode = 0
                Me.Period = 0
                ' Insert mode makes InsertUpdateRecord call GetRecord(0) and append a new row, so
                ' this save goes through the new-row path rather than updating the loaded row.
                If Not Me.InsertUpdateRecord(DataUpdateEnum.Insert) Then
                    Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1062") & "|"
                    Exit Function
                End If
            End If
            ' The locker must be found in the vacant state for this branch, type and number.
            ' Otherwise allotment stops with Msg1043.
            If Not clslocker.GetRecord(pBranchId, pLockerType, pLockerNo, bLocker.eLockerStatus.eVacant) Then
                Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1043") & "|"
                Exit Function
            End If
            ' When IsAvailable fails, the locker's own ErrorStr is copied into this one, followed
            ' by "|".
            If Not clslocker.IsAvailable(0, Nothing, Nothing) Then
                Me.ErrorStr = ErrorStr & clslocker.ErrorStr & "|"
                Exit Function
            End If
            ' The branch working date returned by FetchWorkingDate is used as the allotment date
            ' and as the key's date, so both records carry the same date.
            ldate = FetchWorkingDate(pBranchId)
            ' The locker is marked occupied by this account and stamped with the operator who made
            ' the allotment.
            With clslocker
                .AllotedDate = ldate
                .Status = bLocker.eLockerStatus.eOccupied
                .Acno = Acno
                .AllotOperator = pOperatorID
                .CallFromAllotSurrender = True
                .RentPaidDate = pRentPaidDate
                .RentDueDate = pRentDueDate
                ' AllotAuthorised is left at 0 here. PassLockerAllotment later sets it to 1 under
                ' a different user.
                .AllotAuthorised = 0
                If Not .InsertUpdateRecord(DataUpdateEnum.Update) Then
                    Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1063") & "|"
                    Exit Function
                End If
            End With
            ' The locker key is looked up through the locker's PartyKey, so the locker record must
            ' have been saved with its PartyKey set before this point.
            clsLockerKey = New bLockerKey
            With clsLockerKey
                ' If no key record is found, allotment fails with Msg1065 after the locker has
                ' already been saved as occupied.
                If .GetRecord(pBranchId, clslocker.PartyKey, pLockerType) Then
                    .LockerAccount = Acno
                    .LockerDate = ldate
                    .Status = bLockerKey.eLockerKeyStatus.eGivenToParty
                    If Not .InsertUpdateRecord(DataUpdateEnum.Update) Then
                        Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1064") & "|"
                        Exit Function
                    End If
                Else
                    Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1065") & "|"
                    Exit Function
                End If
            End With
            'Update the locker account for the allotment with 
            'rent dues can be doe using rent paid data form
            Me.LockerType = pLockerType
            ' The locker details are copied into the account only after the locker and key updates
            ' succeed. The account is then saved as allotted.
            Me.LockerNumber = pLockerNo
            Me.Period = pPeriodMonth
            Me.LockerRent = pRentAmt
            ' DueDate is first set to the working date and then overwritten by pRentDueDate a few
            ' lines below, so the value saved is pRentDueDate.
            Me.DueDate = ldate
            Me.Status = eLockerAcStatus.eAlloted
            Me.RentPaidDate = pRentPaidDate
            Me.DueDate = pRentDueDate
            ' When no expiry date is supplied, ExpiryDate is set to Nothing, which is the default
            ' Date value. FillRs passes that value to GetDateForDB.
            If IsDateNull(pExpiryDate) Then
                Me.ExpiryDate = Nothing
            Else
                Me.ExpiryDate = pExpiryDate
            End If
            ' This save uses Update mode, so it writes over the row loaded or inserted earlier in
            ' this call.
            If Not Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1064") & "|"
                Exit Function
            End If
            ' True is returned only after the locker, the key and the account have all been saved.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, myFuncName, g_modName)
        Finally
            clsLockerKey = Nothing
            clslocker = Nothing
            ldate = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Authorises a pending allotment by recording a supervisor on the occupied locker that the
    ''' account points to. The supervisor must not be the operator who made the allotment.
    ''' </summary>
    Public Function PassLockerAllotment(ByVal pBranchId As Integer, ByVal pLocAcNo As Double, ByVal pSupervisor As Integer) As Boolean
        Const myFuncName As String = "PassLockerAllotment"
        Dim clslocker As bLocker
        Try
            clslocker = New bLocker
            Me.ErrorStr = ""
            ' The account is loaded first so that its LockerType and LockerNumber identify the
            ' locker to update.
            If Not Me.GetRecord(pLocAcNo) Then
                Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1051") & "|"
                Exit Function
            End If
            With clslocker
                ' The locker is looked up in the occupied state, matching the status AllotLocker
                ' gave it.
                .GetRecord(pBranchId, Me.LockerType, Me.LockerNumber, bLocker.eLockerStatus.eOccupied)
                ' Maker-checker rule: the operator who allotted the locker cannot also authorise
                ' it. In this case ErrorStr is replaced rather than appended to.
                If .AllotOperator = pSupervisor Then
                    Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1066")
                    Exit Function
                End If
                ' The supervisor and AllotAuthorised = 1 are recorded together, and
                ' CallFromAllotSurrender is passed to bLocker with them.
                .AllotSupervisor = pSupervisor
                .AllotAuthorised = 1
                .CallFromAllotSurrender = True
                If .InsertUpdateRecord(DataUpdateEnum.Update) Then
                    PassLockerAllotment = True
                End If
            End With
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, myFuncName, g_modName)
        Finally
            clslocker = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reverses an allotment made by AllotLocker. The occupied locker goes back to vacant with no
    ''' account, operator or rent dates, and the account goes back to operative with no locker
    ''' details.
    ''' </summary>
    Public Function RejectLockerAllotment(ByVal pBranchId As Integer, ByVal pLocAcNo As Double, ByVal pSupervisor As Integer) As Boolean
        Const myFuncName As String = "RejectLockerAllotment"
        Dim clslocker As bLocker = Nothing
        Try
            clslocker = New bLocker
            Me.ErrorStr = ""
            If Not Me.GetRecord(pLocAcNo) Then
                Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1051") & "|"
                Exit Function
            End If
            With clslocker
                ' The locker is found through the LockerType and LockerNumber that the account
                ' still holds, so this lookup must happen before the account fields are cleared
                ' below.
                .GetRecord(pBranchId, Me.LockerType, Me.LockerNumber, bLocker.eLockerStatus.eOccupied)

                ' Dates are cleared with DBNull.Value, which the locker record stores as null.
                .AllotedDate = System.DBNull.Value
                .Status = bLocker.eLockerStatus.eVacant
                .Acno = 0.0
                .AllotOperator = 0
                .RentPaidDate = System.DBNull.Value
                .RentDueDate = System.DBNull.Value
                .CallFromAllotSurrender = True
                ' A failed locker update returns False with no message added to ErrorStr.
                If Not .InsertUpdateRecord(DataUpdateEnum.Update) Then
                    Exit Function
                End If
            End With
            'Update the locker account for the new allotment rent dues can be done
            'using rent paid data form
            Me.LockerType = ""
            ' LockerType is cleared to "" just above, and FillRs turns "" and these zeros into
            ' database nulls.
            Me.LockerNumber = 0
            Me.Period = 0
            Me.LockerRent = 0.0
            Me.DueDate = System.DBNull.Value
            Me.RentPaidDate = System.DBNull.Value
            Me.Status = eLockerAcStatus.eOperative
            ' The account is saved only after the locker has been released, so a failure here
            ' leaves the locker vacant while the account still shows it as allotted, and ErrorStr
            ' gets Msg1067.
            If Not Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                Me.ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1067") & "|"
                Exit Function
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, myFuncName, g_modName)
        Finally
            clslocker = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Asks the data class for the account that holds a given locker. The ByRef arguments pAcNo,
    ''' pAcName and LTYpe are passed straight through, so any values the data class sets reach the
    ''' caller.
    ''' </summary>
    Public Function GetLockerAcNo(ByVal pBranchCode As Integer, ByVal pLockerType As String, ByVal pLockerNo As Integer, ByRef pAcNo As Long, ByRef pAcName As String, Optional ByRef LTYpe As String = "") As Boolean
        Dim FnName As String = "GetLockerAcNo"
        Dim objData As Solroza.Banking.CBS.CBSData.dLockerAccount = Nothing
        GetLockerAcNo = False
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLockerAccount
            GetLockerAcNo = objData.GetLockerAcNo(pBranchCode, pLockerType, pLockerNo, pAcNo, pAcName, LTYpe)
        Catch ex As Exception
            Throw LANVOVEXError(ex, FnName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Standard IDisposable pattern. It releases the cached table and tells the garbage collector
    ''' not to run a finalizer for this object.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Cleanup happens only once, guarded by the disposed flag. The rows are cleared before the
    ''' table itself is disposed.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            disposed = True
            ' rsMain can be Nothing if no GetRecord or InsertUpdateRecord call ever ran.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Passes mMsg by reference to the data class, so any message the data class sets reaches the
    ''' caller together with its Boolean result.
    ''' </summary>
    Public Function CheckTotalAppropriationAmtDiff(ByRef mMsg As String) As Boolean
        Const cFnName As String = "CheckTotalAppropriationAmtDiff"
        Dim mData As Solroza.Banking.CBS.CBSData.dLockerAccount
        Try
            mData = New Solroza.Banking.CBS.CBSData.dLockerAccount
            CheckTotalAppropriationAmtDiff = mData.CheckTotalAppropriationAmtDiff(mMsg)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnName, g_modName)
        Finally
            mData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts locker rent appropriation vouchers for the working date. Once for each new branch, it
    ''' moves any non-zero GL closing balance to the PL account. Then, for each locker, it posts the
    ''' service tax on its appropriation amount as a credit to the reference account and a debit to
    ''' PL. Nothing is posted unless bLockerParameter.GetRecord finds the parameter record.
    ''' </summary>
    Public Function GenerateLockerRentAppropriationToPL(ByVal mWorkingdate As Object, ByVal pOpr As Integer, ByVal pNodeid As Integer) As Boolean
        Const proc_ As String = "GenerateLockerRentAppropriationToPL"
        Try
            Dim SBSUpdateRs As DataTable = Nothing
            Dim SBRemainingQuaters As DataTable = Nothing
            Dim LastbranchCode As Integer
            Dim Pl_acno, GL_AcNo As Double
            Dim BranchServiceAC, RentAmount, cAmount As Decimal
            Dim LastTdBatchNumber, LastScrollId As Integer
            Dim mData As Solroza.Banking.CBS.CBSData.dLockerAccount = Nothing
            Dim objLockerBranchParameter As bLockerBranchParameter
            Dim objLockerParameter As bLockerParameter
            Dim mdailyTransData As bDailyTransactions
            Dim objChrgCalc As bChargeCalc
            Dim objSTax As STaxPatterns
            Dim ServiceTaxVoucherInfo As String
            Dim objGL As bBranchGLPL
            Dim SbRenwListDr As DataRow
            objLockerBranchParameter = New bLockerBranchParameter
            objLockerParameter = New bLockerParameter
            ' The PL and GL account numbers from the locker parameters are shared by every branch
            ' in the loop.
            If objLockerParameter.GetRecord() Then
                Pl_acno = objLockerParameter.PLAccountNumber
                GL_AcNo = objLockerParameter.GLAccountNumber
                objLockerParameter = New bLockerParameter
                mData = New Solroza.Banking.CBS.CBSData.dLockerAccount

                ' Every row in this list is processed by the loop below.
                SBRemainingQuaters = mData.GetListOfLockerForAppropriationRev
                mdailyTransData = New bDailyTransactions
                objChrgCalc = New bChargeCalc
                objSTax = New STaxPatterns
                objGL = New bBranchGLPL

                ' The branch step runs whenever BranchCode differs from the previous row's. It
                ' therefore runs once per branch only if the list is grouped by branch. For
                ' example, branches 1,1,2 trigger it twice, while 1,2,1 trigger it three times.
                For Each SbRenwListDr In SBRemainingQuaters.Rows
                    ' LastbranchCode starts at 0, so the first row always triggers the branch
                    ' step.
                    If LastbranchCode = 0 Or LastbranchCode <> SbRenwListDr("BranchCode") Then

                        RentAmount = CType(SbRenwListDr("LockerRent"), Decimal)
                        SBSUpdateRs = mData.GetNewRentDiff(CType(SbRenwListDr("LockerType"), String), CType(SbRenwListDr("RentPaidDate"), Date), CType(SbRenwListDr("BranchCode"), Integer))

                        LastbranchCode = SbRenwListDr("BranchCode")

                        ' The branch's GL closing balance is the amount moved to PL. A missing GL
                        ' record counts as a zero balance, and then nothing is posted.
                        If objGL.GetRecord(LastbranchCode, GL_AcNo) Then
                            BranchServiceAC = objGL.ClosingBalance
                        Else
                            BranchServiceAC = 0.0
                        End If
                        ' For example, a closing balance of 1234.567 is posted as a credit of
                        ' 1234.57 to the GL account and a matching debit of 1234.57 to the PL
                        ' account.
                        If BranchServiceAC <> 0 Then
                            mdailyTransData.Amount = Math.Round(BranchServiceAC, 2)
                            mdailyTransData.AcNo = GL_AcNo
                            mdailyTransData.BranchCode = LastbranchCode
                            mdailyTransData.TrnDate = mWorkingdate
                            mdailyTransData.CrDr = TransactionNatureEnum.Credit
                            mdailyTransData.TrnType = 3
                            mdailyTransData.Particulars = "Locker Rent S.tax Voucher on Appropriation  Amount Transfer To Rent Pl A/c "
                            mdailyTransData.VoucherType = VoucherTypesEnum.PaymentVoucher
                            mdailyTransData.TrnProcessType = TransProcessEnum.EntriesFromOtherDept
                            mdailyTransData.VoucherTakenFrom = ModuleTypesEnum.ClearingAdjustments
                            mdailyTransData.ChequeDate = mWorkingdate
                            mdailyTransData.Authorised = 1
                            mdailyTransData.DenominationFlag = 0
                            mdailyTransData.SystemGenerated = 1
                            mdailyTransData.OperatorID = pOpr
                            mdailyTransData.Supervisor = pOpr
                            mdailyTransData.EntryNode = pNodeid
                            mdailyTransData.ServiceTaxVoucherInfo = 0
                            ' The batch number and scroll id held after the previous insert are
                            ' passed in, so entries posted in one run carry those values forward.
                            ' They start at 0 for the first entry.
                            mdailyTransData.TDBatchNumber = LastTdBatchNumber
                            mdailyTransData.ScrollID = LastScrollId
                            mdailyTransData.InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' Whatever TDBatchNumber and ScrollID the object holds after the
                            ' insert are read back and reused for the following entries.
                            LastTdBatchNumber = mdailyTransData.TDBatchNumber
                            LastScrollId = mdailyTransData.ScrollID
                            ' The debit leg reuses the same object. Only the account, the
                            ' credit/debit flag, the type and the particulars change, so the
                            ' amount, date and batch of the credit carry over.
                            mdailyTransData.AcNo = Pl_acno
                            mdailyTransData.CrDr = TransactionNatureEnum.Debit
                            mdailyTransData.TrnType = 3
                            mdailyTransData.Particulars = "Locker Rent S.tax Voucher on Appropriation  Amount Transfer From Rent GL A/c "
                            mdailyTransData.InsertUpdateRecord(DataUpdateEnum.Insert)
                        End If

                    End If

                    ' Branch parameters are looked up with the branch from LastbranchCode and the
                    ' row's locker type. Concatenating with "" turns a null LockerType into an
                    ' empty string before Trim.
                    If objLockerBranchParameter.GetRecord(LastbranchCode, Trim(SbRenwListDr("LockerType") & "")) Then

                        If objSTax.GetRecord(CType(objLockerBranchParameter.ServicePatternNo, Short)) Then

                            ' The tax is calculated on the row's appropriationamount, using the
                            ' branch's service code and pattern number, with the PL account and
                            ' working date.
                            cAmount = objChrgCalc.GetServicetaxNew(System.Math.Round(Val(objLockerBranchParameter.ServiceCode)), Val(objLockerBranchParameter.ServicePatternNo), Pl_acno, mWorkingdate, CType(SbRenwListDr("appropriationamount"), Decimal), ServiceTaxVoucherInfo, False, 0, False, 0D, False)
                            cAmount = Math.Round(cAmount, 2)

                            ' A zero tax after rounding posts nothing for this locker.
                            If cAmount <> 0 Then

                                mdailyTransData.Amount = cAmount
                                mdailyTransData.AcNo = CType(SbRenwListDr("RefAcNo"), Double)
                                mdailyTransData.BranchCode = LastbranchCode
                                mdailyTransData.CrDr = TransactionNatureEnum.Credit
                                mdailyTransData.TrnType = 3
                                mdailyTransData.Particulars = "Locker Rent S.tax Voucher on Appropriation  Amount for " & SbRenwListDr("LockerType") & " - " & SbRenwListDr("LockerNumber")
                                mdailyTransData.VoucherType = VoucherTypesEnum.PaymentVoucher
                                mdailyTransData.TrnProcessType = TransProcessEnum.EntriesFromOtherDept
                                mdailyTransData.VoucherTakenFrom = ModuleTypesEnum.ClearingAdjustments
                                mdailyTransData.Authorised = 1
                                mdailyTransData.TrnDate = mWorkingdate
                                mdailyTransData.DenominationFlag = 0
                                mdailyTransData.SystemGenerated = 1
                                mdailyTransData.OperatorID = pOpr
                                mdailyTransData.Supervisor = pOpr
                                mdailyTransData.EntryNode = pNodeid
                                ' The rounded tax amount is stored as text in
                                ' ServiceTaxVoucherInfo on this entry. The GL/PL transfer above
                                ' stores 0 there.
                                mdailyTransData.ServiceTaxVoucherInfo = CStr(cAmount)
                                mdailyTransData.TDBatchNumber = LastTdBatchNumber
                                mdailyTransData.ChequeDate = mWorkingdate
                                mdailyTransData.ScrollID = LastScrollId
                                ' Both legs are posted only when IsValid accepts the credit entry.
                                If mdailyTransData.IsValid Then
                                    mdailyTransData.InsertUpdateRecord(DataUpdateEnum.Insert)
                                    ' The batch and scroll values are carried forward again, so
                                    ' the debit and later rows continue from this insert.
                                    LastTdBatchNumber = mdailyTransData.TDBatchNumber
                                    LastScrollId = mdailyTransData.ScrollID
                                    mdailyTransData.AcNo = Pl_acno
                                    mdailyTransData.CrDr = TransactionNatureEnum.Debit
                                    mdailyTransData.TrnType = 3
                                    mdailyTransData.Particulars = "Locker Rent S.tax Voucher on Appropriation Amount for " & SbRenwListDr("LockerType") & " - " & SbRenwListDr("LockerNumber") & " From A/c " & SbRenwListDr("RefAcNo")
                                    mdailyTransData.InsertUpdateRecord(DataUpdateEnum.Insert)
                                End If
                            End If
                        End If

                    End If

                Next
            End If
            mData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, proc_, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the operation-stop mark or unmark details straight to the data class and returns its
    ''' result. Exceptions are wrapped by LANVOVEXError.
    ''' </summary>
    Public Function InsertLockerOprStopHistory(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pMark_UnMark As Short, ByVal pReason As String) As Boolean
        Const cFnName As String = "InsertLockerOprStopHistory"
        Dim mData As Solroza.Banking.CBS.CBSData.dLockerAccount
        Try
            mData = New Solroza.Banking.CBS.CBSData.dLockerAccount
            Return mData.InsertLockerOprStopHistory(pBranchCode, pAcNo, pWorkingDate, pOpr, pMark_UnMark, pReason)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the due date change straight to the data class's InsertIntoLockerDueDateUpdation and
    ''' returns its result.
    ''' </summary>
    Public Function InsertIntoLockerDueDateUpdation(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pDueDate As Date, ByVal pOpr As Integer) As Boolean
        Const cFnName As String = "InsertIntoLockerDueDateUpdation"
        Dim mData As Solroza.Banking.CBS.CBSData.dLockerAccount
        Try
            mData = New Solroza.Banking.CBS.CBSData.dLockerAccount()
            Return mData.InsertIntoLockerDueDateUpdation(pBranchCode, pAcNo, pDueDate, pOpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the new due date for the account straight to the data class's UpdateLockerDueDate and
    ''' returns its result.
    ''' </summary>
    Public Function UpdateLockerDueDate(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pDueDate As Date, ByVal pOpr As Integer) As Boolean
        Const cFnName As String = "UpdateLockerDueDate"
        Dim mData As Solroza.Banking.CBS.CBSData.dLockerAccount
        Try
            mData = New Solroza.Banking.CBS.CBSData.dLockerAccount
            Return mData.UpdateLockerDueDate(pBranchCode, pAcNo, pDueDate, pOpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Asks the standing instruction data class whether an instruction exists for the given account
    ''' number.
    ''' </summary>
    Public Function IsSIExists(ByVal pAcno As Double) As Boolean
        Try
            Dim ObjSI As CBSData.dStandingInstruction
            ObjSI = New CBSData.dStandingInstruction
            Return ObjSI.IsSIExists(pAcno)
        Catch ex As Exception
        End Try
    End Function
End Class
