' Builds, loads and saves single change-history records, and offers queries over the change
' history, all through a dChangeHistory data object. AddChanges resolves table and field names to
' codes, fills the mvar fields, works out the terminal node and authorisation details, and calls
' InsertUpdateRecord. InsertUpdateRecord gets a row layout through GetRecord, copies the fields in
' with FillRs and hands the table to the data layer. GetRecord goes the other way, loading
' matching rows into rsMain and copying the first into the fields with FillProperties. The fields
' and rsMain are state shared by these calls on one instance; the other public methods mostly pass
' their arguments straight to the data layer, and every catch block wraps errors with
' LANVOVEXError, the method name and the module name.
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Web

Partial Public Class bChangeHistory
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Working table for the change-history row. GetRecord fills it from the data layer and
    ''' FillProperties reads its first row; InsertUpdateRecord adds or edits that row through FillRs
    ''' and then passes the whole table to dChangeHistory.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Passed to LANVOVEXError by every catch block in this class, together with the method name,
    ''' to label wrapped exceptions.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChangeHistory"

    ''' <summary>
    ''' Set by the first Dispose call, so later calls do nothing.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Backing fields for the properties below. The methods here write them directly as well as
    ''' through the properties.
    ''' </summary>
    Private mvarBranchCode As Integer 'local copy
    Private mvarBatchID As Integer 'local copy
    Private mvarTableCode As Short 'local copy
    Private mvarFieldCode As Short 'local copy
    Private mvarOldValue As String 'local copy
    Private mvarOldDesc As String
    Private mvarNewValue As String 'local copy
    Private mvarNewDesc As String
    Private mvarAcno As Double 'local copy
    Private mvarDepositNumber As Integer 'local copy
    ''' <summary>
    ''' Dates are held as Object so they can carry DBNull.Value when the row has no date, which is
    ''' what FillProperties assigns.
    ''' </summary>
    Private mvarCorrDate As Object 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarNode As Short 'local copy
    Private mvarEffectiveDate As Object 'local copy
    Private mvarFirstCode As Double 'local copy
    Private mvarSecondCode As Double 'local copy
    Private mvarAcProcess As Short 'local copy
    ''' <summary>
    ''' AddChanges sets this to Now, so it records when the change was built, and copies it into
    ''' AuthoDate when the record is authorised.
    ''' </summary>
    Private mvarCorrsysDate As Object 'local copy
    Private mvarNewRec As Short 'local copy
    ''' <summary>
    ''' Only AddChanges, and only when Authorised is 1, sets AuthoNode and AuthoDate; otherwise both
    ''' keep their previous values.
    ''' </summary>
    Private mvarAuthoNode As Integer
    Private mvarAuthoDate As Object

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

    Public Property TableCode() As Short
        Get
            TableCode = mvarTableCode
        End Get
        Set(ByVal value As Short)
            mvarTableCode = value
        End Set
    End Property

    Public Property FieldCode() As Short
        Get
            FieldCode = mvarFieldCode
        End Get
        Set(ByVal value As Short)
            mvarFieldCode = value
        End Set
    End Property

    Public Property OldValue() As String
        Get
            OldValue = mvarOldValue
        End Get
        Set(ByVal value As String)
            mvarOldValue = value
        End Set
    End Property

    Public Property NewValue() As String
        Get
            NewValue = mvarNewValue
        End Get
        Set(ByVal value As String)
            mvarNewValue = value
        End Set
    End Property

    Public Property OldDesc() As String
        Get
            OldDesc = mvarOldDesc
        End Get
        Set(ByVal value As String)
            mvarOldDesc = value
        End Set
    End Property

    Public Property NewDesc() As String
        Get
            NewDesc = mvarNewDesc
        End Get
        Set(ByVal value As String)
            mvarNewDesc = value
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

    Public Property DepositNumber() As Integer
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal value As Integer)
            mvarDepositNumber = value
        End Set
    End Property


    ''' <summary>
    ''' May hold a date, DBNull.Value or Nothing. FillRs converts it with CDate unless IsDateNull
    ''' reports it as empty.
    ''' </summary>
    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal value As Object)
            mvarCorrDate = value
        End Set
    End Property

    ''' <summary>
    ''' Backs the Operator column. FillRs stores a zero here as DBNull in that column.
    ''' </summary>
    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
        End Get
        Set(ByVal value As Integer)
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

    Public Property Node() As Short
        Get
            Node = mvarNode
        End Get
        Set(ByVal value As Short)
            mvarNode = value
        End Set
    End Property


    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal value As Object)
            mvarEffectiveDate = value
        End Set
    End Property

    Public Property FirstCode() As Double
        Get
            FirstCode = mvarFirstCode
        End Get
        Set(ByVal value As Double)
            mvarFirstCode = value
        End Set
    End Property

    Public Property SecondCode() As Double
        Get
            SecondCode = mvarSecondCode
        End Get
        Set(ByVal value As Double)
            mvarSecondCode = value
        End Set
    End Property

    Public Property AcProcess() As Short
        Get
            AcProcess = mvarAcProcess
        End Get
        Set(ByVal value As Short)
            mvarAcProcess = value
        End Set
    End Property

    Public Property CorrsysDate() As Object
        Get
            CorrsysDate = mvarCorrsysDate
        End Get
        Set(ByVal value As Object)
            mvarCorrsysDate = value
        End Set
    End Property


    ''' <summary>
    ''' Only FillProperties assigns this. None of the writing methods set it, so FillRs writes
    ''' whatever value was loaded or left from earlier use.
    ''' </summary>
    Public Property NewRec() As Short
        Get
            NewRec = mvarNewRec
        End Get
        Set(ByVal value As Short)
            mvarNewRec = value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(Value As Integer)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(value As Object)
            mvarAuthoDate = value
        End Set
    End Property
    ''' <summary>
    ''' Copies the first row of rsMain into the properties. DBNull becomes 0 for numbers, an empty
    ''' string for text and DBNull.Value for the date fields. Only row 0 is read, so rsMain must
    ''' have at least one row; GetRecord calls this only when Rows.Count is not zero. Each value is
    ''' converted to its property's type on assignment, for example a small integer column into
    ''' Short.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches before choosing, so the cell is read even when it is
                ' DBNull; the test only decides which value is kept.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                BatchID = IIf(IsDBNull(.Rows(0).Item("batchid")), 0, .Rows(0).Item("batchid"))
                TableCode = IIf(IsDBNull(.Rows(0).Item("TableCode")), 0, .Rows(0).Item("TableCode"))
                FieldCode = IIf(IsDBNull(.Rows(0).Item("FieldCode")), 0, .Rows(0).Item("FieldCode"))
                ' Text loaded here as an empty string goes back as DBNull through FillRs, so a
                ' null OldValue survives a load and save unchanged.
                OldValue = IIf(IsDBNull(.Rows(0).Item("OldValue")), "", .Rows(0).Item("OldValue"))
                NewValue = IIf(IsDBNull(.Rows(0).Item("NewValue")), "", .Rows(0).Item("NewValue"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Rows(0).Item("DepositNumber")), 0, .Rows(0).Item("DepositNumber"))
                ' Date fields keep DBNull.Value rather than a zero date; FillRs checks them with
                ' IsDateNull when writing back.
                CorrDate = IIf(IsDBNull(.Rows(0).Item("CorrDate")), DBNull.Value, .Rows(0).Item("CorrDate"))
                Operator1 = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Node = IIf(IsDBNull(.Rows(0).Item("Node")), 0, .Rows(0).Item("Node"))
                EffectiveDate = IIf(IsDBNull(.Rows(0).Item("EffectiveDate")), DBNull.Value, .Rows(0).Item("EffectiveDate"))
                FirstCode = IIf(IsDBNull(.Rows(0).Item("FirstCode")), 0, .Rows(0).Item("FirstCode"))
                SecondCode = IIf(IsDBNull(.Rows(0).Item("SecondCode")), 0, .Rows(0).Item("SecondCode"))
                OldDesc = IIf(IsDBNull(.Rows(0).Item("OldDesc")), "", .Rows(0).Item("OldDesc"))
                NewDesc = IIf(IsDBNull(.Rows(0).Item("NewDesc")), "", .Rows(0).Item("NewDesc"))
                AcProcess = IIf(IsDBNull(.Rows(0).Item("AcProcess")), 0, .Rows(0).Item("AcProcess"))
                CorrsysDate = IIf(IsDBNull(.Rows(0).Item("CorrsysDate")), DBNull.Value, .Rows(0).Item("CorrsysDate"))
                NewRec = IIf(IsDBNull(.Rows(0).Item("NewRec")), 0, .Rows(0).Item("NewRec"))
                AuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                AuthoDate = IIf(IsDBNull(.Rows(0).Item("AuthoDate")), DBNull.Value, .Rows(0).Item("AuthoDate"))
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current properties into the given row, the reverse of FillProperties. Text that
    ''' is Nothing or empty becomes DBNull, as do Operator and Supervisor when zero and dates for
    ''' which IsDateNull is true. Other numbers are written as they are, so zero stays zero. The row
    ''' must have every listed column; InsertUpdateRecord ensures this by taking the row from
    ''' rsMain.
    ''' </summary>
    Private Sub FillRs(ByRef dr As DataRow)
        Try
            With rsMain
                dr.Item("BranchCode") = BranchCode
                dr.Item("batchid") = BatchID
                dr.Item("TableCode") = TableCode
                dr.Item("FieldCode") = FieldCode
                ' Concatenating an empty string turns Nothing into "", so one comparison covers
                ' both. For example, OldValue of Nothing gives "" and stores DBNull.
                dr.Item("OldValue") = IIf((OldValue & "") = "", DBNull.Value, OldValue)
                dr.Item("NewValue") = IIf((NewValue & "") = "", DBNull.Value, NewValue)
                dr.Item("Acno") = Acno
                dr.Item("DepositNumber") = DepositNumber
                ' Only CorrDate is forced through CDate, so a value that cannot convert to a date
                ' raises an error here, which the catch wraps. The other dates are stored as
                ' given.
                If IsDateNull(CorrDate) Then dr.Item("CorrDate") = DBNull.Value Else dr.Item("CorrDate") = CDate(CorrDate)
                ' Example: AddChanges with pOperator 0 leaves this column DBNull; with 5 it stores
                ' 5.
                dr.Item("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
                dr.Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                ' Authorised is stored as it stands. Zero maps to zero, so unlike Supervisor it
                ' never becomes DBNull.
                dr.Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                dr.Item("Node") = Node
                dr.Item("EffectiveDate") = IIf(IsDateNull(EffectiveDate), DBNull.Value, EffectiveDate)
                dr.Item("FirstCode") = FirstCode
                dr.Item("SecondCode") = SecondCode
                dr.Item("OldDesc") = IIf((OldDesc & "") = "", DBNull.Value, OldDesc)
                dr.Item("NewDesc") = IIf((NewDesc & "") = "", DBNull.Value, NewDesc)
                dr.Item("AcProcess") = AcProcess
                dr.Item("CorrsysDate") = IIf(IsDateNull(CorrsysDate), DBNull.Value, CorrsysDate)
                dr.Item("NewRec") = NewRec
                dr.Item("AuthoNode") = AuthoNode
                dr.Item("AuthoDate") = IIf(IsDateNull(AuthoDate), DBNull.Value, AuthoDate)
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the rows matching branch, batch, table, field and the two codes into rsMain through
    ''' dChangeHistory, replacing whatever rsMain held. When at least one row comes back it fills
    ''' the properties and returns True. With no rows it returns the default False and leaves the
    ''' properties as they were. The data object is disposed when the Using block ends, including
    ''' when an error is wrapped and rethrown.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal BatchNumber As Integer, ByVal TableID As TableNumberEnum, ByVal FieldID As Short, ByVal lgFirstCd As Integer, ByVal lgSecondCd As Integer) As Boolean
        Using dObj As New dChangeHistory
            Try
                rsMain = dObj.GetRecord(BranchID, BatchNumber, TableID, FieldID, lgFirstCd, lgSecondCd, "")
                ' Only row 0 feeds the properties, even if several rows match.
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                End If

            Catch excp As Exception

                Throw LANVOVEXError(excp, "GetRecord", gModuleName)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Saves the current properties through dChangeHistory and returns the data layer's Boolean. In
    ''' Insert mode, or whenever rsMain is Nothing, a fresh row is built; otherwise row 0 of the
    ''' table loaded by GetRecord is overwritten in place. On failure the table code, its name and
    ''' the field code are attached to the exception's Data before wrapping, so the failing record
    ''' can be identified.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Using dObj As New dChangeHistory()
            Try
                ' rsMain being Nothing forces this path even in update mode, for example after
                ' Dispose.
                If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                    rsMain = New DataTable
                    ' GetRecord replaces rsMain with whatever table the data layer returns for
                    ' these arguments, which gives NewRow its column layout. Its Boolean result is
                    ' not used here.
                    GetRecord(0, 0, TableNumberEnum.ChangeHistory, 0, 0, 0)
                    Dim dr As DataRow = rsMain.NewRow
                    ' The row is added before FillRs fills it, so it stays in Added state while
                    ' its values are set.
                    rsMain.Rows.Add(dr)
                    FillRs(dr)
                Else
                    FillRs(rsMain.Rows(0))
                End If

                Dim blnTemp As Boolean = dObj.InsertUpdateRecord(rsMain)

                Return blnTemp
            Catch ex As Exception
                ' GetTableName runs on the same dChangeHistory object inside the catch; the Using
                ' block disposes that object only after the rethrow leaves.
                ex.Data.Add("ChgHistTable", CInt(TableCode) & " " & dObj.GetTableName(TableCode))
                ex.Data.Add("ChgHistField", FieldCode)
                Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Prepares the fields for a batch of changes to one record when the supplied table shows an
    ''' edit. Returns the batch number to use, or 0 when there is nothing to record; only the
    ''' RowState of the first row is checked. Sets branch, batch, table, account, deposit number,
    ''' correction date and operator, and clears Supervisor and Authorised. It writes nothing
    ''' itself.
    ''' </summary>
    Public Function RecordChanges(ByVal BranchID As Integer, ByVal AcnoID As Double, ByVal SerialNumber As Short, ByVal iBatchID As Integer, ByVal CorrectionDate As Object, ByVal UserId As Integer, ByRef NodeID As Short, ByRef TableID As TableNumberEnum, ByRef rs As DataTable) As Integer
        Dim robj As New bRunningNumbers
        Try
            Dim fetchedBatchID As Integer

            ' A missing table, or one with no columns, counts as no changes and returns 0 before
            ' any batch number is taken.
            If rs Is Nothing Then Return 0
            If rs.Columns.Count = 0 Then Return 0

            Dim changesMade As Boolean = False

            ' Added, Deleted and Unchanged states all leave changesMade False, so only an edited
            ' existing row goes on.
            Select Case rs.Rows(0).RowState
                Case DataRowState.Modified
                    changesMade = True
            End Select
            If Not changesMade Then Return 0

            ' A zero batch ID draws the next ChangeHistoryBatchID running number; any other value
            ' is reused, so several calls can share one batch. Example: passing 42 returns 42 and
            ' sets BatchID to 42.
            If iBatchID = 0 Then
                robj = New bRunningNumbers
                fetchedBatchID = robj.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            Else
                fetchedBatchID = iBatchID
            End If

            RecordChanges = fetchedBatchID

            mvarBranchCode = BranchID
            mvarBatchID = fetchedBatchID
            ' The TableNumberEnum value is stored as the Short table code.
            mvarTableCode = TableID
            mvarAcno = AcnoID
            ' SerialNumber is a Short and widens into the Integer deposit number.
            mvarDepositNumber = SerialNumber
            mvarCorrDate = CorrectionDate
            mvarOperator = UserId

            ' With these cleared, FillRs later writes Supervisor as DBNull and Authorised as 0.
            mvarSupervisor = 0
            mvarAuthorised = 0

        Catch excp As Exception
            Throw LANVOVEXError(excp, "RecordChanges", gModuleName)
        Finally
            ' The reference is dropped in Finally on every path, including the early returns of 0.
            robj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds one change-history record from table and field names plus old and new values, and
    ''' inserts it as a new row. Names are resolved to codes through the data layer first, so an
    ''' unknown name fails before anything is written. Returns True once InsertUpdateRecord
    ''' finishes; that method's own Boolean is not checked. Any error carries the table and field
    ''' names in its Data.
    ''' </summary>
    Public Function AddChanges(ByVal pBranchCode As Integer, _
                                ByVal pBatchID As Integer, _
                                ByVal pTableName As String, _
                                ByVal pFieldName As String, _
                                ByVal pOldValue As String, _
                                ByVal pOldDesc As String, _
                                ByVal pNewValue As String, _
                                ByVal pNewDesc As String, _
                                ByVal pAcNo As Double, _
                                Optional ByVal pDepNo As Short = 0, _
                                Optional ByVal pCorrDate As Object = Nothing, _
                                Optional ByVal pOperator As Integer = 0, _
                                Optional ByVal pSupervisor As Integer = 0, _
                                Optional ByVal pAuthorised As Short = 0, _
                                Optional ByVal pNode As Short = 0, _
                                Optional ByVal pEffDate As Object = Nothing, _
                                Optional ByVal pFirstCode As Double = 0, _
                                Optional ByVal pSecondCode As Double = 0, _
                                Optional ByVal AccountProcessId As Object = Nothing, _
                                Optional ByVal pAuthoNode As Object = Nothing) As Boolean

        Dim objContext As HttpContext
        Try
            mvarBranchCode = pBranchCode
            mvarBatchID = pBatchID
            ' Both lookups go by name through dChangeHistory; the field lookup takes the table
            ' name as well as the field name.
            mvarTableCode = GetTableCode(pTableName)
            mvarFieldCode = GetFieldCode(pTableName, pFieldName)
            ' Appending an empty string turns Nothing arguments into "", which FillRs then stores
            ' as DBNull.
            mvarOldValue = pOldValue & ""
            mvarOldDesc = pOldDesc & ""
            mvarNewValue = pNewValue & ""
            mvarNewDesc = pNewDesc & ""
            mvarAcno = pAcNo
            mvarDepositNumber = pDepNo
            mvarCorrDate = pCorrDate
            mvarOperator = pOperator
            mvarSupervisor = pSupervisor
            mvarAuthorised = pAuthorised
            ' A positive pNode is used as given. Otherwise, inside a web request whose session
            ' holds TerminalID, that session value is used. In every other case pNode itself is
            ' kept, even if it is zero or negative. Example: pNode 0 with TerminalID "12" in the
            ' session gives Node 12.
            objContext = HttpContext.Current
            If Not objContext Is Nothing Then
                If pNode <= 0 Then
                    If Not VB.IsNothing(objContext.Session) Then
                        If Not VB.IsNothing(objContext.Session("TerminalID")) Then
                            ' CInt converts the stored session value; a value that is not numeric
                            ' raises an error, which the catch wraps.
                            mvarNode = CInt(objContext.Session("TerminalID"))
                        Else
                            mvarNode = pNode
                        End If
                    Else
                        mvarNode = pNode
                    End If
                Else
                    mvarNode = pNode
                End If
            Else
                mvarNode = pNode
            End If

            mvarEffectiveDate = pEffDate
            mvarFirstCode = pFirstCode
            mvarSecondCode = pSecondCode
            ' This call's system time stamps the record and, for authorised entries, its
            ' authorisation date.
            mvarCorrsysDate = Now
            ' When no process ID is passed, AcProcess keeps whatever value this instance already
            ' held. Val reads the leading number of the argument, so "7" gives 7.
            If Not IsNothing(AccountProcessId) Then
                mvarAcProcess = Val(AccountProcessId)
            End If

            ' When Authorised is 1, the authorisation date takes the same Now stamp and a missing
            ' supervisor defaults to the operator. A self-authorised record takes the current Node
            ' as AuthoNode. Example: operator 5 with supervisor 0 becomes supervisor 5, and
            ' AuthoNode equals Node; operator 5 with supervisor 8 and pAuthoNode 3 gives AuthoNode
            ' 3.
            If mvarAuthorised = 1 Then
                mvarAuthoDate = mvarCorrsysDate
                If mvarSupervisor = 0 Then
                    mvarSupervisor = mvarOperator
                End If
                If mvarOperator = mvarSupervisor Then
                    mvarAuthoNode = mvarNode
                Else
                    ' If pAuthoNode is not passed in this case, AuthoNode keeps its earlier value.
                    If Not IsNothing(pAuthoNode) Then
                        mvarAuthoNode = CInt(pAuthoNode)
                    End If
                End If
            End If

            ' Insert mode always builds a new row, so each AddChanges call adds one record rather
            ' than editing one loaded earlier.
            InsertUpdateRecord(DataUpdateEnum.Insert)
            AddChanges = True

        Catch excp As Exception
            excp.Data.Add("ChgHistTable", pTableName)
            excp.Data.Add("ChgHistField", pFieldName)
            Throw LANVOVEXError(excp, "AddChanges", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the code the data layer gives for the named table; AddChanges calls this before
    ''' writing.
    ''' </summary>
    Public Function GetTableCode(ByRef pTableName As String) As Short
        Try
            Dim robj As New dChangeHistory
            GetTableCode = robj.GetTableCode(pTableName)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetTableCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's code for a field of the named table.
    ''' </summary>
    Public Function GetFieldCode(ByRef pTableName As String, ByRef pFieldName As String) As Short
        Try
            Dim robj As New dChangeHistory
            GetFieldCode = robj.GetFieldCode(pTableName, pFieldName)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetFieldCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the account, branch, date range, limit number and flag straight to the data layer and
    ''' returns its table unchanged. The date-range methods after it follow the same pattern.
    ''' </summary>
    Public Function sSetInsDates(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As DateTime, _
    ByVal pEndDt As DateTime, _
    ByVal pLimitNo As Byte, _
    ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetInsDates(pAcNo, pBranchCode, pStartDt, pEndDt, pLimitNo, pForEffOrRenDate)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "sSetInsDates", gModuleName)
        End Try
    End Function

    Public Function fSetDocDates(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As DateTime, _
    ByVal pEndDt As DateTime, _
    ByVal pLimitNo As Byte, _
    ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetDocDates(pAcNo, pBranchCode, pStartDt, pEndDt, pLimitNo, pForEffOrRenDate)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fSetDocDates", gModuleName)
        End Try
    End Function

    Public Function fSetStockDates(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As DateTime, _
    ByVal pEndDt As DateTime, _
    ByVal pLimitNo As Byte, _
    ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetStockDates(pAcNo, pBranchCode, pStartDt, pEndDt, pLimitNo, pForEffOrRenDate)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fSetStockDates", gModuleName)
        End Try
    End Function

    Public Function fSetReveiwDates(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As DateTime, _
    ByVal pEndDt As DateTime, _
    ByVal pLimitNo As Byte, _
    ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetReveiwDates(pAcNo, pBranchCode, pStartDt, pEndDt, pLimitNo, pForEffOrRenDate)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fSetReveiwDates", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the methods around it, this one takes no limit number and calls the data layer's
    ''' fSetIncrPLrRate.
    ''' </summary>
    Public Function fSetPLRRates(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As DateTime, _
    ByVal pEndDt As DateTime, _
    ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetIncrPLrRate(pAcNo, pBranchCode, pStartDt, pEndDt, pForEffOrRenDate)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fSetPLRRates", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Here and in fSetLimitAmount the dates arrive as Object, so callers may pass values other
    ''' than DateTime; they reach the data layer as they are.
    ''' </summary>
    Public Function fSetDrawingPower(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As Object, _
    ByVal pEndDt As Object, _
    ByVal pLimitNo As Integer) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetDrawingPower(pAcNo, pBranchCode, pStartDt, pEndDt, pLimitNo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fSetDrawingPower", gModuleName)
        End Try
    End Function

    Public Function fSetLimitAmount(ByVal pAcNo As Double, _
    ByVal pBranchCode As Integer, _
    ByVal pStartDt As Object, _
    ByVal pEndDt As Object, _
    ByVal pLimitNo As Byte) As DataTable
        Try
            Dim dic As New dChangeHistory
            Return dic.fSetLimitAmount(pAcNo, pBranchCode, pStartDt, pEndDt, pLimitNo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "fSetLimitAmount", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the correction list for an account and fills each row's ProcessName from its
    ''' AcProcess value. The returned table must have both columns, or the loop fails and the error
    ''' is wrapped.
    ''' </summary>
    Public Function GetListForAccountCorrection(ByVal dblAcNo As Double, _
                                                ByVal lgBranchId As Integer) As DataTable
        Dim dt As New DataTable
        Try
            Dim dObj As New dChangeHistory
            dt = dObj.GetListForAccountCorrection(dblAcNo, lgBranchId)
            For Each dr As DataRow In dt.Rows
                ' The AcProcess cell is converted to AccountOpeningProcessEnum for the call. A
                ' value with no matching branch gives ProcessName the value Nothing.
                dr("ProcessName") = GetProcessName(dr("AcProcess"))
            Next
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForAccountCorrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Maps an account-opening process value to the display name of its screen by testing each enum
    ''' member in turn. A value that matches none returns Nothing, because the function result is
    ''' never assigned.
    ''' </summary>
    Private Function GetProcessName(ByVal intScreenId As Solroza.Banking.CBS.Enums.EnumClass.AccountOpeningProcessEnum) As String
        Try
            'Return the Object Name of the screen on which the Record has been made
            If intScreenId = AccountOpeningProcessEnum.GeneralDetails Then
                GetProcessName = "General"
            ElseIf intScreenId = AccountOpeningProcessEnum.JointNames Then
                GetProcessName = "Joint Names"
            ElseIf intScreenId = AccountOpeningProcessEnum.Nominee Then
                GetProcessName = "Nominees"
            ElseIf intScreenId = AccountOpeningProcessEnum.Signatures Then
                GetProcessName = "Signatories"
            ElseIf intScreenId = AccountOpeningProcessEnum.Remarks Then
                GetProcessName = "Remarks"
            ElseIf intScreenId = AccountOpeningProcessEnum.PowerOfAttorney Then
                GetProcessName = "Power of Attorney"
            ElseIf intScreenId = AccountOpeningProcessEnum.StatisticsCodes Then
                GetProcessName = "Statistical Codes"
            ElseIf intScreenId = AccountOpeningProcessEnum.LimitsAndSecurity Then
                GetProcessName = "Limit & Security"
            ElseIf intScreenId = AccountOpeningProcessEnum.SuretyNames Then
                GetProcessName = "Surety"
            ElseIf intScreenId = AccountOpeningProcessEnum.Loan Then
                GetProcessName = "Loan"
            ElseIf intScreenId = AccountOpeningProcessEnum.Disbursement Then
                GetProcessName = "Disbursement"
            ElseIf intScreenId = AccountOpeningProcessEnum.RepaySchedule Then
                GetProcessName = "Repayment Schedule"
            ElseIf intScreenId = AccountOpeningProcessEnum.TDLinking Then
                GetProcessName = "TDLink"
            ElseIf intScreenId = AccountOpeningProcessEnum.Charges Then
                GetProcessName = "Charges"
            ElseIf intScreenId = AccountOpeningProcessEnum.DrInterest Then
                GetProcessName = "Dr. Interest"
            ElseIf intScreenId = AccountOpeningProcessEnum.CrInterest Then
                GetProcessName = "Cr. Interest"
            ElseIf intScreenId = AccountOpeningProcessEnum.PenalInterest Then
                GetProcessName = "Penal Interest"
            ElseIf intScreenId = AccountOpeningProcessEnum.PenalInterestCalculation Then
                GetProcessName = "Penal Interest Calculation"
            ElseIf intScreenId = AccountOpeningProcessEnum.AgclgInt Then
                GetProcessName = "Ag. Clearing Interest"
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetProcessName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes branch, account, user and batch to the data layer and returns its Boolean result.
    ''' </summary>
    Public Function MarkCorrectedAccount(ByVal iBranchCode As Integer, _
                                         ByVal dblAcNo As Double, _
                                         ByVal sprUserID As Integer, _
                                         ByVal lgBatchId As Integer) As Boolean
        Dim dObj As New dChangeHistory
        Try
            Return dObj.MarkCorrectedAccount(iBranchCode, dblAcNo, sprUserID, lgBatchId)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "MarkCorrectedAccount", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches change rows for a batch and branch, with account, second code and table as optional
    ''' filters. The eight branches leave out each filter that is Nothing instead of passing it, so
    ''' the data layer's own defaults apply; every branch passes the final empty string. Example:
    ''' with only pTableId given, the call is GetListByBatchId(batch, branch, , , pTableId, "").
    ''' </summary>
    Public Function GetListByBatchId(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, Optional ByRef pAcNo As Object = Nothing, Optional ByRef pSecondCode As Object = Nothing, Optional ByRef pTableId As Object = Nothing) As DataTable
        Dim dt As New DataTable
        Dim robj As dChangeHistory
        Try
            robj = New dChangeHistory
            If Not IsNothing(pAcNo) Then
                If Not IsNothing(pSecondCode) Then
                    If Not IsNothing(pTableId) Then
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, pAcNo, pSecondCode, pTableId, "")
                    Else
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, pAcNo, pSecondCode, , "")
                    End If
                Else
                    If Not IsNothing(pTableId) Then
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, pAcNo, , pTableId, "")
                    Else
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, pAcNo, , , "")
                    End If

                End If
            Else
                If Not IsNothing(pSecondCode) Then
                    If Not IsNothing(pTableId) Then
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, , pSecondCode, pTableId, "")
                    Else
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, , pSecondCode, , "")
                    End If
                Else
                    If Not IsNothing(pTableId) Then
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, , , pTableId, "")
                    Else
                        dt = robj.GetListByBatchId(pBatchNo, pBranchId, , , , "")
                    End If

                End If
            End If
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListByBatchId", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetListByBatchId. Each of account, first code and second code
    ''' that is Nothing is left out of the data-layer call, so its default is used. Example: with
    ''' only pFirstCd set, the call is GetCorrectedListByTableCode(branch, table, , pFirstCd).
    ''' </summary>
    Public Function GetCorrectedListByTableCode(ByVal pBranchId As Integer, _
                                                ByVal pTableCode As Short, _
                                                Optional ByRef pAcNo As Object = Nothing, _
                                                Optional ByRef pFirstCd As Object = Nothing, _
                                                Optional ByRef pSecondCd As Object = Nothing) As DataTable
        Dim dt As New DataTable
        Dim robj As dChangeHistory
        Try
            robj = New dChangeHistory
            If IsNothing(pAcNo) Then
                If IsNothing(pFirstCd) Then
                    If IsNothing(pSecondCd) Then
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode)
                    Else
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, , , pSecondCd)
                    End If
                Else
                    If IsNothing(pSecondCd) Then
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, , pFirstCd)
                    Else
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, , pFirstCd, pSecondCd)
                    End If
                End If
            Else
                If IsNothing(pFirstCd) Then
                    If IsNothing(pSecondCd) Then
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, pAcNo)
                    Else
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, pAcNo, , pSecondCd)
                    End If
                Else
                    If IsNothing(pSecondCd) Then
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, pAcNo, pFirstCd)
                    Else
                        dt = robj.GetCorrectedListByTableCode(pBranchId, pTableCode, pAcNo, pFirstCd, pSecondCd)
                    End If
                End If
            End If

            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetCorrectedListByTableCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches the customer correction list. Rows whose table name matches one of four customer
    ''' tables get a readable TableDescr label; other rows keep the description the data layer
    ''' supplied.
    ''' </summary>
    Public Function GetListForCustomerCorrection(ByVal pCustNo As Integer, ByVal pBranchId As Integer, Optional ByVal pUser As String = "") As DataTable
        Dim str As String
        Try
            Dim dObj As New dChangeHistory
            Dim dt As DataTable = dObj.GetListForCustomerCorrection(pCustNo, pBranchId, pUser)
            For Each dr As DataRow In dt.Rows
                ' The name comes from the row's TableCode through the same data object. UCase
                ' makes the comparisons ignore case, so "CustomerNominee" and "CUSTOMERNOMINEE"
                ' both match.
                str = dObj.GetTableName(dr("TableCode"))
                If UCase(str) = "CUSTOMER" Then dr("TableDescr") = "Customer Details"
                If UCase(str) = "CUSTOMERNOMINEE" Then dr("TableDescr") = "Customer Nominee Details"
                If UCase(str) = "CUSTOMERREMARKS" Then dr("TableDescr") = "Customer Remarks Details"
                If UCase(str) = "KYCDETAILS" Then dr("TableDescr") = "Customer KYC Details"
            Next
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForCustomerCorrection", gModuleName)
        End Try
    End Function

    Public Function GetListForLimitCorrection(ByVal pBranchId As Integer, ByVal pAcNo As Double, ByVal pLimitNo As Short) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForLimitCorrection(pBranchId, pAcNo, pLimitNo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForLimitCorrection", gModuleName)
        End Try
    End Function

    Public Function GetListForDailyDepAgentCorr(ByVal pBranchId As Integer, ByVal pAgentCode As Integer) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForDailyDepAgentCorr(pBranchId, pAgentCode)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForDailyDepAgentCorr", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Only the guarantee type comes from the caller; the first argument is always the fixed value
    ''' 9999.
    ''' </summary>
    Public Function GetListForGuaranteeCorr(ByVal pGuaranteeType As String) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForGuaranteeCorr(9999, pGuaranteeType)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForGuaranteeCorr", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Every filter, including the optional account and user ranges and the flags, goes unchanged
    ''' to the data layer in the same order.
    ''' </summary>
    Public Function GetRecordsForTables(ByVal ListOfBranches As String, _
                                  ByVal ListOfTables As String, _
                                  ByVal Startdate As Object, _
                                  ByVal EndDate As Object, _
                                  Optional ByVal mShowSecondDate As Boolean = False, _
                                  Optional ByVal pFAcno As Double = 0, _
                                  Optional ByVal ptAcno As Double = 0, _
                                  Optional ByVal menuRights As Short = 0, _
                                  Optional ByVal mForCustCorr As Boolean = False, _
                                  Optional ByVal Fromuser As Integer = 0, _
                                  Optional ByVal touser As Integer = 0, _
                                  Optional ByVal Fusernm As String = "", _
                                  Optional ByVal Tousernm As String = "") As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetRecordsForTables(ListOfBranches, ListOfTables, Startdate, EndDate, mShowSecondDate, pFAcno, ptAcno, menuRights, mForCustCorr, Fromuser, touser, Fusernm, Tousernm)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordsForTables", gModuleName)
        End Try
    End Function

    Public Function GetListForUserCorr(ByVal intUserCode As Short, ByVal lngBranchcode As Short) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForUserCorrection(intUserCode, lngBranchcode)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForUserCorr", gModuleName)
        End Try
    End Function

    Public Function GetListForGuaranteeIssueCorrection(ByVal pBranchId As Integer, ByVal pAcNo As Double, ByVal pGuaranteeNo As Short) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForGuaranteeIssueCorrection(pBranchId, pAcNo, pGuaranteeNo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForGuaranteeIssueCorrection", gModuleName)
        End Try
    End Function

    Public Function GetListForLockerMstCorrection(ByVal pBranchId As Integer, ByVal pLockerType As String, ByVal pLockerNo As Integer) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForLockerMstCorrection(pBranchId, pLockerType, pLockerNo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForLockerMstCorrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The table code arrives as a String here, unlike the Short codes elsewhere, and is passed to
    ''' the data layer with the rest of the filters.
    ''' </summary>
    Public Function GetChangeHistory(ByVal pBranchId As Integer, _
                                     ByVal pTableCode As String, _
                                     ByVal pFromAcno As Double, _
                                     ByVal pToAcno As Double, _
                                     ByVal pFromDate As Date, _
                                     ByVal pToDate As Date, _
                                     ByVal pOrder As Integer, _
                                     Optional ByVal mCode As Short = 0) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetChangeHistory(pBranchId, pTableCode, pFromAcno, pToAcno, pFromDate, pToDate, pOrder, mCode)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetChangeHistory", gModuleName)
        End Try
    End Function

    Public Function GetChangeHistorytableList() As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetChangeHistorytableList()
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetChangeHistorytableList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' A non-zero mCode selects the report table list for that code; zero, the default, selects the
    ''' condition-wise list.
    ''' </summary>
    Public Function GetChangeHistorytableListNew(Optional ByVal mCode As Short = 0) As DataTable
        Try
            Dim dObj As New dChangeHistory
            If mCode <> 0 Then
                Return dObj.GetChangeHistoryTableListForReport(mCode)
            Else
                Return dObj.GetChangeHistorytableListConditionWise()
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetChangeHistorytableList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Every returned row gets the same TableDescr label, overwriting what the data layer supplied.
    ''' </summary>
    Public Function GetListForCustomerPISCurrection(ByVal pCustNo As Integer, ByVal pBranchId As Integer) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Dim dt As DataTable = dObj.GetListForCustomerPISCurrection(pCustNo, pBranchId)
            For Each dr As DataRow In dt.Rows
                dr("TableDescr") = "Customer PIS Details"
            Next
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForCustomerPISCurrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Every returned row gets the label "Terminals" in TableDescr, whatever the data layer put
    ''' there.
    ''' </summary>
    Public Function GetListForTerminalCorrection(ByVal intTerminalNumber As Integer, ByVal pBranchId As Integer) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Dim dt As DataTable = dObj.GetListForTerminalCorrection(intTerminalNumber, pBranchId)
            For Each dr As DataRow In dt.Rows
                dr("TableDescr") = "Terminals"
            Next
            Return dt
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForTerminalCorrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's integer result for the branch and table. As in
    ''' GetCorrectedListByTableCode, each of account, first code and second code that is Nothing is
    ''' left out, so the data layer's defaults apply.
    ''' </summary>
    Public Function GetListForNewRecordByCode(ByVal pBranchId As Integer, ByVal pTableCode As Short, Optional ByRef pAcNo As Object = Nothing, Optional ByRef pFirstCd As Object = Nothing, Optional ByRef pSecondCd As Object = Nothing) As Integer
        Try
            Dim dObj As New dChangeHistory
            If IsNothing(pAcNo) Then
                If IsNothing(pFirstCd) Then
                    If IsNothing(pSecondCd) Then
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode)
                    Else
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, , , pSecondCd)
                    End If
                Else
                    If IsNothing(pSecondCd) Then
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, , pFirstCd)
                    Else
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, , pFirstCd, pSecondCd)
                    End If
                End If
            Else
                If IsNothing(pFirstCd) Then
                    If IsNothing(pSecondCd) Then
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, pAcNo)
                    Else
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, pAcNo, , pSecondCd)
                    End If
                Else
                    If IsNothing(pSecondCd) Then
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, pAcNo, pFirstCd)
                    Else
                        Return dObj.GetListForNewRecordByCode(pBranchId, pTableCode, pAcNo, pFirstCd, pSecondCd)
                    End If
                End If
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForNewRecordByCode", gModuleName)
        End Try
    End Function

    Public Function GetListForPensionAcCorrection(ByVal PPONo As String) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForPensionAcCorrection(PPONo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForPensionAcCorrection", gModuleName)
        End Try
    End Function

    Public Function GetListForDPClientMasterCorrection(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim dObj As New dChangeHistory
            Return dObj.GetListForDPClientMasterCorrection(pAutoNo)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForDPClientMasterCorrection", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Releases rsMain and tells the garbage collector this instance needs no finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag is set first, so repeated calls skip the cleanup. Rows are cleared before
    ''' the table is disposed, and rsMain is then set to Nothing, which sends a later
    ''' InsertUpdateRecord down its insert path.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True

            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

End Class
