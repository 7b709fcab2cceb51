' Handles daily deposit collection records posted by agents and the vouchers generated from them.
' One record's columns are held in properties and moved to and from the first row of rsMain by
' FillProperties and FillRs; all database work goes through dDailyDepositTransaction and related
' data classes. The main workflows run in order over a record's life: InsertUpdateForDistribuion
' writes pending rows for an agent and date, PassReject sets their status, GenerateEntry or
' GenerateFIEntry posts credit and collection-account vouchers, and GenerateCommVoucher posts
' agent commission. The posting helpers share mDailyTrn, mDayAgent and the running total
' mvarCurAgentTotal. Progress is reported to the caller through the MsgInfo and ProcessAcNo
' events.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Configuration
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.AppConfiguration
Imports Solroza.Banking.CBS.Functional.Common
Imports Solroza.Banking.CBS.CBSProc.CBSBusiness
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Instance fields such as mvarCurAgentTotal, mDayAgent, ErrorStr and rsMain carry over from one
''' call to the next. Calls made on the same instance therefore see each other's leftover state, so
''' a caller that needs a clean run should use a fresh instance.
''' </summary>
Public Class bDailyDepositTransaction
    Inherits BusinessCommon
    ''' <summary>
    ''' Each catch block passes this module name and the failing method's name to LANVOVEXError, and
    ''' then throws the exception that LANVOVEXError returns.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDailyDepositTransaction"
    ''' <summary>
    ''' These backing fields hold one row's values. FillProperties loads them from rsMain row 0,
    ''' turning DBNull into 0. FillRs writes them back, turning 0 into DBNull. As a result, a stored
    ''' 0 and a stored null read back the same.
    ''' </summary>
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarSerialNumber As Short 'local copy
    Private mvarAgentCode As Integer 'local copy
    ''' <summary>
    ''' Typed Object so that it can hold either a date or DBNull.Value. It maps to the ImportDate
    ''' column, not to a column named EntryDate.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarTransactionAmount As Decimal 'local copy
    Private mvarTransactionDate As Object 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarCommCalculated As Short 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    ''' <summary>
    ''' The record key, stored in the "Auto" column. FillRs never writes this field back. Instead,
    ''' InsertUpdateRecord and InsertUpdateForDistribuion set it when they allocate a new key
    ''' through GetNextAutoNo.
    ''' </summary>
    Private mvarAuto As Integer
    ''' <summary>
    ''' FillProperties does not fill this field. PostInDaily uses it as the voucher supervisor, and
    ''' falls back to Operator_Renamed when it is 0.
    ''' </summary>
    Private mvarAutorisedBy As Integer 'copy of local variable for AutorisedBy property

    ''' <summary>
    ''' Most validation methods append their messages here with a trailing "|", and nothing in this
    ''' class clears the string. A caller that reuses an instance therefore sees messages from
    ''' earlier calls. GenerateEntry, GenerateFIEntry and PostTDSVouchers overwrite the string
    ''' instead of appending to it.
    ''' </summary>
    Private mvarErrorStr As String
    Public Property ErrorStr() As String
        Get
            ErrorStr = mvarErrorStr
        End Get
        Set(ByVal Value As String)
            mvarErrorStr = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the last progress line built for the MsgInfo event. GenerateEntry and GenerateFIEntry
    ''' overwrite it for every message they raise.
    ''' </summary>
    Private vstrMsg As String
    Public Property VMsg() As String
        Get
            VMsg = vstrMsg
        End Get
        Set(ByVal Value As String)
            vstrMsg = Value
        End Set
    End Property

    ''' <summary>
    ''' A single voucher object reused by every posting helper. Each helper sets the fields it needs
    ''' and then calls InsertUpdateRecord. Callers read its ErrorStr after a failed post to build
    ''' their failure messages.
    ''' </summary>
    Private mDailyTrn As New bDailyTransactions
    Private mDayDepCtrl As New bDailyDepositControl
    ''' <summary>
    ''' A cached agent record. The posting helpers reload it only when its Code differs from the
    ''' requested agent, so several posts for the same agent share one lookup.
    ''' </summary>
    Private mDayAgent As New bDailyAgent
    ''' <summary>
    ''' Taken once per agent in GenerateEntry, then passed into PostInDaily. Passing them lets
    ''' PostInDaily skip its own agent lookup.
    ''' </summary>
    Private strAgentName As String
    Private dblCollectionAccount As Double
    Private dtDailyAgent As DataTable
    ''' <summary>
    ''' The amount for the agent-level voucher. The party-credit branches of PostInDaily and
    ''' FIPostInDaily add each posted amount to it, and the commission helpers also add to it. The
    ''' agent entry (IsForAgentEntry) posts its current value. GenerateEntry and GenerateFIEntry
    ''' overwrite it before making that entry.
    ''' </summary>
    Private mvarCurAgentTotal As Decimal

    ''' <summary>
    ''' The record key. GetRecord is called with this value, and InsertUpdateRecord sets it when
    ''' inserting a new row.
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

    Public Property SerialNumber() As Short
        Get
            SerialNumber = mvarSerialNumber
        End Get
        Set(ByVal Value As Short)
            mvarSerialNumber = Value
        End Set
    End Property

    Public Property AgentCode() As Integer
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal Value As Integer)
            mvarAgentCode = Value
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

    Public Property TransactionAmount() As Decimal
        Get
            TransactionAmount = mvarTransactionAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTransactionAmount = Value
        End Set
    End Property

    Public Property TransactionDate() As Object
        Get
            TransactionDate = mvarTransactionDate
        End Get
        Set(ByVal Value As Object)
            mvarTransactionDate = Value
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

    Public Property CommCalculated() As Short
        Get
            CommCalculated = mvarCommCalculated
        End Get
        Set(ByVal Value As Short)
            mvarCommCalculated = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the Operator column. The posting helpers use it as OperatorID, and FIPostInDaily
    ''' also uses it as Supervisor.
    ''' </summary>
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Set only by callers. PostInDaily uses it as Supervisor and passes it to IsPassing when it is
    ''' nonzero.
    ''' </summary>
    Public Property AutorisedBy() As Integer
        Get
            AutorisedBy = mvarAutorisedBy
        End Get
        Set(Value As Integer)
            mvarAutorisedBy = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised with the account number before each row is posted in entry generation. The commission
    ''' workflows raise it with the agent code instead.
    ''' </summary>
    Public Event ProcessAcNo(ByVal pAcNo As Double)
    ''' <summary>
    ''' Carries progress and failure text. The text contains HTML font markup unless pIsfromBranch
    ''' is True, in which case it is plain.
    ''' </summary>
    Public Event MsgInfo(ByVal pstrMsg As String)

    ''' <summary>
    ''' Replaced by each GetRecord call and by the insert paths. FillProperties and FillRs only ever
    ''' touch Rows(0).
    ''' </summary>
    Private rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Requires at least one row in rsMain. If the table is empty, Rows(0) throws, and the
    ''' exception is rethrown through LANVOVEXError. Numeric nulls become 0, while the two date
    ''' columns keep DBNull. For example, a row with a null Supervisor yields Supervisor = 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))

                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))

                SerialNumber = IIf(IsDBNull(.Rows(0)("SerialNumber")), 0, .Rows(0)("SerialNumber"))

                AgentCode = IIf(IsDBNull(.Rows(0)("AgentCode")), 0, .Rows(0)("AgentCode"))

                ' The ImportDate column feeds the EntryDate property. FillRs writes EntryDate back
                ' to ImportDate.
                EntryDate = IIf(IsDBNull(.Rows(0)("ImportDate")), DBNull.Value, .Rows(0)("ImportDate"))

                TransactionAmount = IIf(IsDBNull(.Rows(0)("TransactionAmount")), 0, .Rows(0)("TransactionAmount"))

                TransactionDate = IIf(IsDBNull(.Rows(0)("TransactionDate")), DBNull.Value, .Rows(0)("TransactionDate"))

                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))

                CommCalculated = IIf(IsDBNull(.Rows(0)("CommCalculated")), 0, .Rows(0)("CommCalculated"))

                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))

                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))

                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0), which must already exist. Zero numbers and values that
    ''' IsDate rejects are stored as DBNull. For example, Acno = 0 stores DBNull, and FillProperties
    ''' later reads that back as 0. Auto is not written here.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("SerialNumber") = IIf(SerialNumber = 0, DBNull.Value, SerialNumber)
                .Rows(0)("AgentCode") = IIf(AgentCode = 0, DBNull.Value, AgentCode)
                .Rows(0)("ImportDate") = IIf(Not IsDate(EntryDate), DBNull.Value, EntryDate)
                .Rows(0)("TransactionAmount") = IIf(TransactionAmount = 0, DBNull.Value, TransactionAmount)
                .Rows(0)("TransactionDate") = IIf(Not IsDate(TransactionDate), DBNull.Value, TransactionDate)
                ' Both branches yield Status, so the column always receives a number and is never
                ' DBNull.
                .Rows(0)("Status") = IIf(Status = 0, 0, Status)
                .Rows(0)("CommCalculated") = IIf(CommCalculated = 0, DBNull.Value, CommCalculated)
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub SaveAll()
    End Sub

    ''' <summary>
    ''' PrimKey is a Short, so a key passed in must fit within -32,768 to 32,767; converting a
    ''' larger Integer key raises OverflowException. When the lookup finds no row, the function
    ''' returns False and the properties keep their previous values.
    ''' </summary>
    Public Function GetRecord(ByRef PrimKey As Short, Optional dt As DataTable = Nothing) As Boolean
        Dim lobjAccess As dDailyDepositTransaction
        lobjAccess = New dDailyDepositTransaction
        Try
            lobjAccess = New dDailyDepositTransaction
            rsMain = lobjAccess.GetRecord(PrimKey, "", dt)
            ' With Option Strict Off, the row count is treated as a Boolean, so any count other
            ' than zero counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
            lobjAccess = Nothing
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' FillRs writes into the first row of rsMain, so an update needs a row loaded by GetRecord
    ''' before this call. An insert writes a new row under the next Auto number.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lobjAccess As dDailyDepositTransaction
        lobjAccess = New dDailyDepositTransaction

        Try
            Dim drNew As DataRow

            lobjAccess = New dDailyDepositTransaction

            ' This branch runs only if an earlier data call left rsMain as Nothing. In that case
            ' the record for the current Auto_Renamed is reloaded before the insert or update.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(Auto_Renamed)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The result of GetRecord(0) serves as a template. Its columns shape the new row
                ' that is added below.
                rsMain = lobjAccess.GetRecord(0, "", Nothing)
                drNew = rsMain.NewRow()
                ' The allocated key is stored in mvarAuto, so Auto_Renamed reports the new
                ' record's key after the call.
                mvarAuto = lobjAccess.GetNextAutoNo("DailyDepositTransaction")
                drNew("Auto") = mvarAuto
                rsMain.Rows.Add(drNew)
            End If


            ' FillRs writes Rows(0). On an insert, that row is the new drNew only when the
            ' template table came back with no rows.
            FillRs()

            ' The whole rsMain table is handed to the data layer in one call, and its result
            ' becomes this function's return value.
            InsertUpdateRecord = lobjAccess.InsertUpdateRecord(rsMain)
            lobjAccess = Nothing

            If InsertUpdateRecord = True Then
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Private Function IsValid() As Boolean
        Dim strFields, strValues As String
        Try
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' A thin wrapper around the data layer. The defaults pDepAcNo = 0 and pBranchCode = 0 are
    ''' passed through unchanged, and the data layer decides what 0 means.
    ''' </summary>
    Public Function GetDistributionListForAgent(ByVal pAgentCode As Integer, ByVal pTrnDate As Date, Optional ByVal pDepAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim lObjDdTrn As New dDailyDepositTransaction
        Try
            lObjDdTrn = New dDailyDepositTransaction
            GetDistributionListForAgent = lObjDdTrn.GetDistributionListForAgent(pAgentCode, pTrnDate, pDepAcNo, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistributionListForAgent", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same arguments as GetDistributionListForAgent, but forwarded to the data layer's
    ''' GetDistributionListForAgentNew query.
    ''' </summary>
    Public Function GetDistributionListForAgentNew(ByVal pAgentCode As Integer, ByVal pTrnDate As Date, Optional ByVal pDepAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim lObjDdTrn As New dDailyDepositTransaction
        Try
            lObjDdTrn = New dDailyDepositTransaction
            GetDistributionListForAgentNew = lObjDdTrn.GetDistributionListForAgentNew(pAgentCode, pTrnDate, pDepAcNo, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistributionListForAgent", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Boolean unchanged. The wrapper adds no checks of its own.
    ''' </summary>
    Public Function CheckDuplicateDDInsallment(ByVal pAgentCode As Integer, ByVal pTrnDate As Date, Optional ByVal pDepAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0) As Boolean
        Dim lObjDdTrn As New dDailyDepositTransaction
        Try
            lObjDdTrn = New dDailyDepositTransaction
            CheckDuplicateDDInsallment = lObjDdTrn.CheckDuplicateDDInsallment(pAgentCode, pTrnDate, pDepAcNo, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistributionListForAgent", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces an agent's distribution for one working date. The method deletes the existing rows,
    ''' then inserts one pending row per input row with a nonzero amount, and sends all new rows in
    ''' a single InsertUpdateRecord call. If pRsWithAmount has no rows, the delete still runs but
    ''' nothing is inserted, and the function returns False.
    ''' </summary>
    Public Function InsertUpdateForDistribuion(ByRef pRsWithAmount As DataTable, Optional ByVal pAgentCode As Integer = 0, Optional pWorkingDate As Object = Nothing, Optional pOpr As Integer = 0, Optional ByVal mBranchCode As Integer = 0) As Boolean
        Dim rsTmp As DataTable = New DataTable
        Dim mTrnAuto As Integer
        Dim blnReturn As Boolean
        Dim lDdTrn As New dDailyDepositTransaction
        Dim DRw As DataRow, DrNew As DataRow
        Dim dblAcNo As Double = 0
        Try
            lDdTrn = New dDailyDepositTransaction
            ' A single key is allocated here. The loop then numbers the rows itself, counting up
            ' from this value.
            mTrnAuto = lDdTrn.GetNextAutoNo("DailyDepositTransaction")
            mvarAuto = mTrnAuto
            blnReturn = True
            AgentCode = pAgentCode
            EntryDate = pWorkingDate
            If (blnReturn) Then
                ' When exactly one row is supplied, that row's account number narrows the delete
                ' to that account. Otherwise 0 is passed to the delete.
                If pRsWithAmount.Rows.Count = 1 Then
                    dblAcNo = pRsWithAmount.Rows(0)("Acno")
                End If
                lDdTrn.DeleteExistingRecords(AgentCode, EntryDate, dblAcNo, mBranchCode)

                rsTmp = lDdTrn.GetBlackRecordForDistribution()

                If pRsWithAmount.Rows.Count > 0 Then

                    Dim RwTmp As DataTable = pRsWithAmount

                    rsMain = lDdTrn.GetRecord(0, "", Nothing)

                    For Each DRw In pRsWithAmount.Rows
                        ' Rows with a DBNull or zero amount are skipped. The key counter still
                        ' advances for them, which leaves gaps: for amounts 100, 0 and 50 starting
                        ' at key 500, the inserted rows get keys 500 and 502.
                        If IIf(IsDBNull(DRw("TRansactionAmount")), 0, DRw("TRansactionAmount")) <> 0 Then
                            DrNew = rsMain.NewRow()
                            DrNew("BranchCode") = DRw("BranchCode")
                            DrNew("AgentCode") = pAgentCode
                            DrNew("Acno") = DRw("Acno")
                            DrNew("ImportDate") = pWorkingDate
                            DrNew("TransactionDate") = pWorkingDate
                            DrNew("Operator") = pOpr
                            DrNew("TransactionAmount") = DRw("TRansactionAmount")
                            ' New rows start at Status 0. PassReject later sets 1 on pass or 9 on
                            ' reject, and GenerateEntry marks posted rows with 2.
                            DrNew("Status") = 0
                            DrNew("Auto") = mTrnAuto
                            DrNew("SerialNumber") = 1

                            rsMain.Rows.Add(DrNew)
                        End If
                        mTrnAuto = mTrnAuto + 1
                    Next
                    RwTmp = Nothing
                    ' The returned Boolean is the data layer's result for inserting every new row
                    ' at once.
                    Return lDdTrn.InsertUpdateRecord(rsMain)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateForDistribuion", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' A pass-through to the data layer. mFromTrnAutho defaults to False and is forwarded
    ''' unchanged.
    ''' </summary>
    Public Function GetList(ByVal pAgentCode As Integer, ByVal pEntryDate As Date, ByVal pBranchCode As Integer, ByVal pGetListCondition As GetRecordConditionEnum, Optional ByVal mFromTrnAutho As Boolean = False) As DataTable
        Try
            Dim lObjDepmast As New dDailyDepositTransaction
            lObjDepmast = New dDailyDepositTransaction
            GetList = lObjDepmast.GetList(pAgentCode, pEntryDate, pBranchCode, pGetListCondition, mFromTrnAutho)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pRetFieldList is ByRef and is forwarded to the data layer, which can fill it.
    ''' IsValidForEntryGeneration uses this method to find rows that are still uncredited.
    ''' </summary>
    Public Function GetListForUnCreditedAcNo(ByVal pAgentCode As Integer, ByVal pEntryDate As Object, ByVal pBranchCode As Integer, ByRef pRetFieldList As String) As DataTable
        Try
            Dim lObjDepmast As New dDailyDepositTransaction
            lObjDepmast = New dDailyDepositTransaction
            GetListForUnCreditedAcNo = lObjDepmast.GetListForUnCreditedAcNo(pAgentCode, pEntryDate, pBranchCode, pRetFieldList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnCreditedAcNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the agent range, date, branch and condition unchanged. pRetFieldList is passed
    ''' ByRef as well.
    ''' </summary>
    Public Function GetListGroupedByAgentDate(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pEntryDate As Object, ByVal pBranchCode As Integer, ByVal pGetListCondition As GetRecordConditionEnum, ByRef pRetFieldList As String) As DataTable
        Try
            Dim lObjDept As New dDailyDepositTransaction
            lObjDept = New dDailyDepositTransaction
            GetListGroupedByAgentDate = lObjDept.GetListGroupedByAgentDate(pFromAgentCode, pToAgentCode, pEntryDate, pBranchCode, pGetListCondition, pRetFieldList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListGroupedByAgentDate", g_modName)
        End Try
    End Function

	''' <summary>
	''' Sets Status, Supervisor and Authorised on the rows whose keys are listed in pAutoArr, then
	''' saves them. Rows entered by the supervisor pSpr are left unchanged. When such a row is the
	''' only row, the call fails with Msg0704. For example, with three rows where one was entered by
	''' pSpr, only the other two are passed.
	''' </summary>
	Public Function PassReject(ByVal pPassRejectTrn As TransactionPassRejectEnum, ByRef pAutoArr As String, ByVal pSpr As Short, Optional ByVal fBranchCode As Integer = 0) As Boolean
		Dim rs As New DataTable
		Dim DRw As DataRow
		Dim lObjTrn As New dDailyDepositTransaction
		Dim lngTmpAgnetCode As Integer
		Dim blnUpdate As Boolean
		Dim objTmp As New Object
		Dim lngBranchCode As Integer
		Try
			lObjTrn = New dDailyDepositTransaction

			' Returns False when the data layer yields Nothing, because the function's default
			' return value is False.
			rs = lObjTrn.GetRangeOfRecord(pAutoArr, 0, 0, , , fBranchCode)
			If rs Is Nothing Then Exit Function

			If rs.Rows.Count Then
				For Each DRw In rs.Rows
					' This compares the row's Operator to the supervisor. With more than one row,
					' a matching row is skipped but stays in rs, so it is saved without changes.
					If DRw("Operator") = pSpr Then
						If rs.Rows.Count <> 1 Then
							Continue For
						Else
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0704") & "|"
							Return False
						End If
					Else
						blnUpdate = True
					End If
					lngTmpAgnetCode = DRw("AgentCode")
					objTmp = DRw("ImportDate")
					lngBranchCode = DRw("BranchCode")
					' Pass sets Status 1 and records the supervisor. Reject sets Status 9 only.
					' Any other enum value leaves the row as it was.
					If pPassRejectTrn = TransactionPassRejectEnum.Pass Then
						DRw("Status") = 1
						DRw("Supervisor") = pSpr
						DRw("Authorised") = 1
					ElseIf pPassRejectTrn = TransactionPassRejectEnum.Reject Then
						DRw("Status") = 9
					End If
				Next
			End If

			' The save runs only when at least one row had a different operator. If there was
			' none, the function returns False.
			If blnUpdate Then
				PassReject = lObjTrn.InsertUpdateRecord(rs)
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "PassReject", g_modName)
		End Try
	End Function

	''' <summary>
	''' For each agent in the range that has rows for pForDate, this method checks the agent's
	''' collection account, credits each open deposit account, and marks the posted rows. It then
	''' posts one agent-level voucher for the total and updates the agent's dates. Skipped agents
	''' leave a message in ErrorStr, but the method still returns True. A failed agent-level voucher
	''' returns False at once.
	''' </summary>
	Public Function GenerateEntry(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsfromBranch As Boolean = False) As Boolean
		Dim lDTTmp As New DataTable
		Dim lDTSumTmp As New DataTable
		Dim lDTAgentTmp As New DataTable
		Dim lDTFinalTmp As New DataTable
		Dim objectDrTemp As DataRow
		Dim lngCurrentCode As Integer
		Dim lngCounterTemp As Integer
		Dim lngAgentIndex As Integer
		Dim lblnPost As Boolean

		Dim lDdTrn As New dDailyDepositTransaction
		Dim lobjDeposit As New bDepositMaster
		Dim lDayAgent As New dDailyAgent

		Dim objBAccountTypeBr As bAccountTypeBr
		Dim objBAccounts As bAccounts
		Dim objBAccountMaster As bAccountMaster
		Dim lintAcType As Short
		Dim objBDailyAgent As bDailyAgent
		Dim lcurPassingWithDrawal As PassingIndicatorEnum
		Dim lcurPassingStat As PassingIndicatorEnum
		Dim lblnIsSufficientFund As Boolean
		Dim WithDrawalAmount As Decimal
		Dim Currentbal As Decimal
		Dim lblnAvailable As Boolean

		objBAccountTypeBr = New bAccountTypeBr
		objBAccounts = New bAccounts
		objBAccountMaster = New bAccountMaster
		objBDailyAgent = New bDailyAgent

		Try

			' The scope gets a 10-minute timeout and ReadCommitted isolation.
			Dim tmrTimeSpan As TimeSpan = New TimeSpan(0, 10, 0)
			Dim txScopeOption As Transactions.TransactionScopeOption
			' AppSettings.Get returns Nothing when the key is missing, and Nothing is not equal to
			' "1". Only the value "1" enlists the work in a transaction. Any other value
			' suppresses it, so each write stands on its own.
			If ConfigurationManager.AppSettings.Get("DAILYDEPSCOPE") = "1" Then
				txScopeOption = Transactions.TransactionScopeOption.Required
			Else
				txScopeOption = Transactions.TransactionScopeOption.Suppress
			End If

			Dim optTrnOption As New Transactions.TransactionOptions
			optTrnOption.IsolationLevel = Transactions.IsolationLevel.ReadCommitted
			optTrnOption.Timeout = tmrTimeSpan

			' Only the path that reaches Complete commits the work. Any Return or Exit Function
			' inside the Using disposes the scope without completing it. Under Required, that
			' rolls back everything done for every agent.
			Dim lTxScope As New Transactions.TransactionScope(txScopeOption, optTrnOption)
			Using lTxScope
				lDdTrn = New dDailyDepositTransaction
				lobjDeposit = New bDepositMaster
				lDayAgent = New dDailyAgent

				' Returns one row per agent to process. Returning Nothing from this Boolean
				' function yields False.
				lDTTmp = lDdTrn.GetRangeOfRecordForEntryGenGolbal(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode)
				If lDTTmp Is Nothing Then Return Nothing
				For lngAgentIndex = 0 To lDTTmp.Rows.Count - 1
					' Both bounds are set to the current row's agent code, so the range queries
					' below fetch one agent at a time. A DBNull code becomes 0.
					pStartAgentCode = IIf(IsDBNull(lDTTmp.Rows(lngAgentIndex)("AgentCode")), 0, lDTTmp.Rows(lngAgentIndex)("AgentCode"))
					pEndAgentCode = IIf(IsDBNull(lDTTmp.Rows(lngAgentIndex)("AgentCode")), 0, lDTTmp.Rows(lngAgentIndex)("AgentCode"))

					' If the agent record is not found, both balance checks are skipped, and that
					' agent's rows are still posted below.
					If objBDailyAgent.GetRecord(pBranchCode, pStartAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForDetails) Then
						' Agents with AllowDebit = 0 must have enough available balance in the
						' collection account to cover the day's total.
						If objBDailyAgent.AllowDebit = 0 Then
							lDTSumTmp = lDdTrn.GetSumRangeOfRecordForEntryGen(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode)
							If lDTSumTmp.Rows.Count > 0 Then mvarCurAgentTotal = lDTSumTmp.Rows(0).Item(0)
							If objBAccountMaster.GetRecord(objBDailyAgent.CollectionAccount, True) Then
								With objBAccountMaster
									' Available balance = ClearBalance − FreezingAmount − day's
									' total + FlexiBalance, with DrawingPower added only when that
									' is below WithBalLimit. Example: 10,000 − 1,000 − 9,500 + 0 =
									' −500. Below a limit of 0, DrawingPower 200 makes it −300, so
									' the agent is skipped.
									WithDrawalAmount = (.ClearBalance - .FreezingAmount) - mvarCurAgentTotal
									WithDrawalAmount = WithDrawalAmount + .FlexiBalance
									If WithDrawalAmount < .WithBalLimit Then
										WithDrawalAmount = WithDrawalAmount + .DrawingPower
										' The −0.001 tolerance lets shortfalls that come only from
										' rounding pass.
										If WithDrawalAmount < -0.001 Then
											' This assignment replaces ErrorStr rather than
											' appending to it, so only the last skipped agent's
											' shortfall remains. The amount is shown unsigned with
											' two decimals, for example "300.00".
											ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(Math.Abs(WithDrawalAmount), "##########0.00"))) & "|"
											Continue For
										End If

										lblnIsSufficientFund = True
									End If

								End With
							Else
								' When the collection account is missing, the agent is skipped
								' only if GetBankNature returns 11. For any other value, control
								' falls through and the agent's rows are posted.
								If GetBankNature() = 11 Then
									vstrMsg = "Failed for Agent " & CStr(objBDailyAgent.Code) & " - " & objBDailyAgent.AgentName & " Collection A/c " & CStr(objBDailyAgent.CollectionAccount) & " Not Found.. "
									vstrMsg = vstrMsg & mDailyTrn.ErrorStr
									RaiseEvent MsgInfo(vstrMsg)
									Continue For
								End If

							End If
						Else


							' Agents that allow debit go through the same balance calculation. A
							' shortfall here does not by itself skip the agent; the SOD passing
							' flags are checked next.
							lDTSumTmp = lDdTrn.GetSumRangeOfRecordForEntryGen(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode)
							If lDTSumTmp.Rows.Count > 0 Then mvarCurAgentTotal = lDTSumTmp.Rows(0).Item(0)
							If objBAccountMaster.GetRecord(objBDailyAgent.CollectionAccount, True) Then
								With objBAccountMaster
									Currentbal = (.ClearBalance - .FreezingAmount) - mvarCurAgentTotal
									Currentbal = Currentbal + .FlexiBalance
									If Currentbal < .WithBalLimit Then
										Currentbal = Currentbal + .DrawingPower

										' The account-level and branch-level passing settings are
										' consulted only for a real shortfall. If the account
										' record cannot be loaded, the agent is not skipped.
										If Currentbal < -0.001 Then
											If objBAccounts.GetRecord(objBDailyAgent.CollectionAccount, Nothing, 0, 0, True) Then
												lintAcType = CShort(Me(objBDailyAgent.CollectionAccount))
												lblnAvailable = objBAccountTypeBr.GetRecord(lintAcType, gBranchCode(mvarAcno), objBAccounts.CurrencyCode, True)

												lcurPassingWithDrawal = objBAccountTypeBr.WithdrawalPassing
												lcurPassingStat = objBAccounts.StatisticsCodes.PassingIndicator
												' The agent is skipped only when neither flag
												' permits it: the branch account type's
												' WithdrawalPassing is not enmPassingSOD and the
												' account's PassingIndicator is not
												' enmPassingSODIgnore. Either flag set lets posting
												' go ahead despite the shortfall.
												If (lcurPassingWithDrawal <> PassingIndicatorEnum.enmPassingSOD) And (lcurPassingStat <> PassingIndicatorEnum.enmPassingSODIgnore) Then
													ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(Math.Abs(Currentbal), "##########0.00"))) & "|"
													Continue For
												End If
											End If
										Else

											lblnIsSufficientFund = True
										End If
									Else
										lblnIsSufficientFund = True
									End If
								End With
							Else
								If GetBankNature() = 11 Then
									vstrMsg = "Failed for Agent " & CStr(objBDailyAgent.Code) & " - " & objBDailyAgent.AgentName & " Collection A/c " & CStr(objBDailyAgent.CollectionAccount) & " Not Found.. "
									vstrMsg = vstrMsg & mDailyTrn.ErrorStr
									RaiseEvent MsgInfo(vstrMsg)
									Continue For
								End If
							End If

						End If
					End If

					' Fetches the agent's individual rows. Nothing aborts the method without
					' completing the scope.
					lDTAgentTmp = lDdTrn.GetRangeOfRecordForEntryGen(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode)
					If lDTAgentTmp Is Nothing Then Return Nothing
					' lngCurrentCode starts as the first row's agent code. At the last row, the
					' agent-level voucher is posted under this code.
					If lDTAgentTmp.Rows.Count Then lngCurrentCode = lDTAgentTmp.Rows(0)("AgentCode")
					lngCounterTemp = 0


					For Each objectDrTemp In lDTAgentTmp.Rows
						lngCounterTemp = lngCounterTemp + 1
						' lngCurrentCode was read from the same first row, so in effect the agent
						' header message is raised once, on the first row.
						If lngCurrentCode <> GetIntegerValue(lDTAgentTmp.Rows(0)("AgentCode")) Or lngCounterTemp = 1 Then
							strAgentName = objBDailyAgent.AgentName
							dblCollectionAccount = objBDailyAgent.CollectionAccount
							If pIsfromBranch = False Then
								vstrMsg = strAgentName & "<BR> "
							Else
								vstrMsg = strAgentName
							End If
							RaiseEvent MsgInfo(vstrMsg)
						End If
						RaiseEvent ProcessAcNo(objectDrTemp("Acno"))
						Dim lDepMaster As New dDepositmaster
						' A closed deposit, or one reported by isDepositclose, gets a failure
						' message. Its row is not marked, so it is excluded from the agent total.
						If lDepMaster.isDepositclose(GetDoubleValue(objectDrTemp("Acno")), 1) Then
							If pIsfromBranch = False Then
								vstrMsg = " <Font Face=Verdana size = 1.5 color =red > FAILED  " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & objectDrTemp("TransactionAmount") & ")</Font>"
								vstrMsg = vstrMsg & "a/c not found in DepositMaster or  Deposit marked as closed ! "
							Else
								vstrMsg = "FAILED  : " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & objectDrTemp("TransactionAmount") & ")"
								vstrMsg = vstrMsg & "a/c not found in DepositMaster or   Deposit marked as closed ! "
							End If
							RaiseEvent MsgInfo(vstrMsg)
						Else
							' The row's operator becomes the voucher's OperatorID. It also becomes
							' the supervisor when AutorisedBy is 0.
							Operator_Renamed = objectDrTemp("Operator")
							' Credits the deposit account with the row amount. The agent name and
							' collection account captured above are passed in so that PostInDaily
							' does not reload the agent.
							If PostInDaily(objectDrTemp("AgentCode"), objectDrTemp("BranchCode"), objectDrTemp("ImportDate"), objectDrTemp("TransactionAmount"), objectDrTemp("Acno"), , , dblCollectionAccount, strAgentName) Then
								' lngCounterTemp − 1 is the current row's index. Status 2 in this
								' in-memory table marks the row as posted for the Compute call
								' below.
								lDTAgentTmp.Rows(lngCounterTemp - 1)("Status") = 2
								lDTAgentTmp.Rows(lngCounterTemp - 1)("TransactionDate") = pForDate

								' Deposit number 1 is passed along with the amount, the
								' entry-generation date and the row's import date.
								lDdTrn.UpdateDepositmasterAfterVoucherGen(objectDrTemp("BranchCode"), GetDoubleValue(objectDrTemp("acno")), 1, objectDrTemp("TransactionAmount"), pForDate, objectDrTemp("ImportDate"))
								If pIsfromBranch = False Then
									vstrMsg = " <Font Face=Verdana size = 1.5 color =blue > " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & objectDrTemp("TransactionAmount") & ") Cr. </Font>"
								Else
									vstrMsg = " " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & objectDrTemp("TransactionAmount") & ") Cr. "
								End If
								RaiseEvent MsgInfo(vstrMsg)
							Else
								vstrMsg = " <Font Face=Verdana size = 1.5 color =red > FAILED  " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & objectDrTemp("TransactionAmount") & ")</Font>"
								vstrMsg = vstrMsg & mDailyTrn.ErrorStr
								RaiseEvent MsgInfo(vstrMsg)
							End If

						End If


						' At the last row, the agent-level voucher is posted.
						If lDTAgentTmp.Rows.Count = lngCounterTemp Then
							' The total is rebuilt from rows marked 2, so failed and closed rows
							' are excluded. For example, with rows of 100, 200 and 50 where 200
							' failed, the total is 150. When nothing matched, Val of the empty
							' string gives 0.
							mvarCurAgentTotal = Val(lDTAgentTmp.Compute("SUM(TransactionAmount)", "Status=2") & "")

							' Inside the loop the row count is never 0, so the IIf yields 0. The
							' test therefore holds whenever lngCurrentCode is nonzero.
							If lngCurrentCode <> IIf(lDTAgentTmp.Rows.Count <> 0, 0, lDTAgentTmp.Rows(0)("AgentCode")) Then

								If lngCurrentCode Then
									' The IsForAgentEntry call ignores the amount argument and
									' posts mvarCurAgentTotal to the collection account.
									If PostInDaily(0, pBranchCode, pForDate, 0, 0, True, , dblCollectionAccount, strAgentName) Then
										If pIsfromBranch = False Then
											vstrMsg = strAgentName + "/ in A/c " + CStr(dblCollectionAccount) + "    " + CStr(mvarCurAgentTotal) + " Dr. "
										Else
											vstrMsg = strAgentName + " : in A/c " + CStr(dblCollectionAccount) + "    " + CStr(mvarCurAgentTotal) + " Dr. "
										End If
										RaiseEvent MsgInfo(vstrMsg)
										' The agent's details are updated only after the
										' agent-level voucher succeeds.
										lDayAgent.UpdateDetailsThruEntryGen(pBranchCode, lngCurrentCode, pForDate)
									Else
										If pIsfromBranch = False Then
											vstrMsg = "Failed for Agent " + strAgentName + " / in A/c " + CStr(dblCollectionAccount) + "     " + CStr(mvarCurAgentTotal) + " Dr. "
											vstrMsg = vstrMsg + mDailyTrn.ErrorStr
										Else
											vstrMsg = "Failed for Agent " + strAgentName + " : in A/c " + CStr(dblCollectionAccount) + "     " + CStr(mvarCurAgentTotal) + " Dr. "
											vstrMsg = vstrMsg + mDailyTrn.ErrorStr
										End If

										RaiseEvent MsgInfo(vstrMsg)
										' A failed agent-level voucher ends the whole run without
										' completing the scope.
										GenerateEntry = False
										Exit Function
									End If
								End If

								mvarCurAgentTotal = 0
								If lDTAgentTmp.Rows.Count = 0 Then
									lngCurrentCode = IIf(IsDBNull(objectDrTemp("AgentCode")), 0, objectDrTemp("AgentCode"))
								End If
							End If

							' pStartAgentCode holds the current agent here, so only that agent's
							' entry date is updated.
							lDayAgent.updateDailyAgentEntryDate(pStartAgentCode, pBranchCode, pForDate)

						End If
					Next objectDrTemp
					objectDrTemp = Nothing
				Next lngAgentIndex

				lDTFinalTmp = lDTAgentTmp

				lblnPost = True

				If lDTFinalTmp.Rows.Count = 0 Then
					For Each objectDrTemp In lDTFinalTmp.Rows
						If lblnPost Then
							lDayAgent.updateDailyAgentLastCreditDate(GetIntegerValue(objectDrTemp("AgentCode")), pBranchCode, pForDate)
						End If
					Next
				End If
				' This is the one point where the scope is marked complete. Under Required, the
				' whole run commits here.
				If lTxScope IsNot Nothing Then lTxScope.Complete()
				Return True
			End Using
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateEntry", g_modName)
		Finally
		End Try
	End Function

	''' <summary>
	''' Posts one payment, pAmount for account pAcNo, for each matching agent. The credit goes to
	''' the deposit account and the debit goes to either the collection account or pSuspenseAcNo.
	''' Voucher keys and the batch number come back through the ByRef parameters. No
	''' TransactionScope is opened here, so vouchers already inserted stay in place when a later
	''' step fails. The return value comes from UpdateDepositMasterFI.
	''' </summary>
	Public Function GenerateFIEntry(ByVal pStartAgentCode As Integer, ByVal pEndAgentCode As Integer, ByVal pForDate As Date, ByVal pBranchCode As Integer, ByVal pValueDate As Date, Optional ByVal pIsfromBranch As Boolean = False, Optional ByVal pAuto As Integer = 0, Optional ByRef pTDBatchNumber As Integer = 0, Optional ByRef pCrAtuo As Integer = 0, Optional ByRef pDrAtuo As Integer = 0, Optional ByVal pAgentId As Integer = 0, Optional ByVal pAgentTranId As Integer = 0, Optional ByVal pDeviceId As String = "", Optional ByVal pAmount As Double = 0, Optional ByVal pAcNo As Long = 0, Optional ByVal pSuspenseAcNo As Long = 0) As Boolean
		Dim lDTTmp As New DataTable
		Dim lDTSumTmp As New DataTable
		Dim lDTFinalTmp As New DataTable
		Dim objectDrTemp As DataRow
		Dim lngCurrentCode As Integer
		Dim lngCounterTemp As Integer
		Dim lngAgentIndex As Integer

		Dim lDdTrn As New dDailyDepositTransaction
		Dim lobjDeposit As New bDepositMaster
		Dim lDayAgent As New dDailyAgent

		Dim objBAccountTypeBr As bAccountTypeBr
		Dim objBAccounts As bAccounts
		Dim objBAccountMaster As bAccountMaster
		Dim lintAcType As Short
		Dim objBDailyAgent As bDailyAgent
		Dim lcurPassingWithDrawal As PassingIndicatorEnum
		Dim lcurPassingStat As PassingIndicatorEnum
		Dim lblnIsSufficientFund As Boolean
		Dim Currentbal As Decimal
		Dim lblnAvailable As Boolean

		Dim strDesc As String = ""

		objBAccountTypeBr = New bAccountTypeBr
		objBAccounts = New bAccounts
		objBAccountMaster = New bAccountMaster
		objBDailyAgent = New bDailyAgent

		Try
			lDdTrn = New dDailyDepositTransaction
			lobjDeposit = New bDepositMaster
			' The fetch is narrowed to pAcNo, so the range normally yields the agent or agents
			' holding that account.
			lDTTmp = lDdTrn.GetRangeOfRecordForEntryGenGolbalFI(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode, , pAcNo)
			If lDTTmp Is Nothing Then Return Nothing
			For lngAgentIndex = 0 To lDTTmp.Rows.Count - 1
				pStartAgentCode = IIf(IsDBNull(lDTTmp.Rows(lngAgentIndex)("AgentCode")), 0, lDTTmp.Rows(lngAgentIndex)("AgentCode"))
				pEndAgentCode = IIf(IsDBNull(lDTTmp.Rows(lngAgentIndex)("AgentCode")), 0, lDTTmp.Rows(lngAgentIndex)("AgentCode"))

				' pAuto is passed as the record condition argument, where GenerateEntry passes
				' All_Records.
				If objBDailyAgent.GetRecord(pBranchCode, pStartAgentCode, pAuto, GetRecordReasonEnum.enmForDetails) Then
					If objBDailyAgent.AllowDebit = 0 Then
						' With AllowDebit = 0, the total is simply pAmount and only the account's
						' existence is checked. No balance test is made.
						mvarCurAgentTotal = pAmount
						If objBAccountMaster.GetRecord(objBDailyAgent.CollectionAccount, True) Then
						Else
							If GetBankNature() = 11 Then
								vstrMsg = "Failed for Agent " & CStr(objBDailyAgent.Code) & " - " & objBDailyAgent.AgentName & " Collection A/c " & CStr(objBDailyAgent.CollectionAccount) & " Not Found.. "
								vstrMsg = vstrMsg & mDailyTrn.ErrorStr
								RaiseEvent MsgInfo(vstrMsg)
								Continue For
							End If

						End If
					Else

						mvarCurAgentTotal = pAmount
						' A nonzero suspense account skips the balance test, because the debit
						' then goes to the suspense account.
						If pSuspenseAcNo = 0 Then
							If objBAccountMaster.GetRecord(objBDailyAgent.CollectionAccount, True) Then
								With objBAccountMaster
									Currentbal = (.ClearBalance - .FreezingAmount) - mvarCurAgentTotal
									Currentbal = Currentbal + .FlexiBalance
									If Currentbal < .WithBalLimit Then
										Currentbal = Currentbal + .DrawingPower

										If Currentbal < -0.001 Then
											If objBAccounts.GetRecord(objBDailyAgent.CollectionAccount, Nothing, 0, 0, True) Then
												lintAcType = CShort(Me(objBDailyAgent.CollectionAccount))
												lblnAvailable = objBAccountTypeBr.GetRecord(lintAcType, objBAccounts.BranchCode, objBAccounts.CurrencyCode, True)

												lcurPassingWithDrawal = objBAccountTypeBr.WithdrawalPassing
												lcurPassingStat = objBAccounts.StatisticsCodes.PassingIndicator
												If (lcurPassingWithDrawal <> PassingIndicatorEnum.enmPassingSOD) And (lcurPassingStat <> PassingIndicatorEnum.enmPassingSODIgnore) Then
													ErrorStr = String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0312"), Trim(VB6.Format(Math.Abs(Currentbal), "##########0.00"))) & "|"
													' Unlike GenerateEntry, a shortfall here that no
													' passing flag permits ends the whole call with
													' False.
													Exit Function
												End If
											End If
										Else

											lblnIsSufficientFund = True
										End If
									Else
										lblnIsSufficientFund = True
									End If
								End With
							Else
								If GetBankNature() = 11 Then
									vstrMsg = "Failed for Agent " & CStr(objBDailyAgent.Code) & " - " & objBDailyAgent.AgentName & " Collection A/c " & CStr(objBDailyAgent.CollectionAccount) & " Not Found.. "
									vstrMsg = vstrMsg & mDailyTrn.ErrorStr
									RaiseEvent MsgInfo(vstrMsg)
									Continue For
								End If
							End If
						End If

					End If
				End If
				' The fetch is filtered by account and amount, so only rows matching this payment
				' are processed.
				lDTSumTmp = lDdTrn.GetRangeOfRecordForEntryGenFI(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode, , pAcNo, pAmount)
				If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent
				If lDTSumTmp Is Nothing Then Return Nothing
				If lDTSumTmp.Rows.Count Then lngCurrentCode = lDTSumTmp.Rows(0)("AgentCode")
				lngCounterTemp = 0
				For Each objectDrTemp In lDTSumTmp.Rows
					lngCounterTemp = lngCounterTemp + 1
					' The IIf yields 0 while rows exist. So for a nonzero agent code, the agent is
					' reloaded and the header raised on every row, not just the first.
					If lngCurrentCode <> IIf(lDTSumTmp.Rows.Count <> 0, 0, lDTSumTmp.Rows(0)("AgentCode")) Or lngCounterTemp = 1 Then
						mDayAgent.GetRecord(lDTSumTmp.Rows(0)("BranchCode"), lngCurrentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom)
						If pIsfromBranch = False Then
							vstrMsg = mDayAgent.AgentName & "<BR> "
						Else
							vstrMsg = mDayAgent.AgentName
						End If
						RaiseEvent MsgInfo(vstrMsg)
					End If
					RaiseEvent ProcessAcNo(objectDrTemp("Acno"))
					' The deposit must load for deposit number 1. A DBNull status or status 9 is
					' reported as closed.
					If lobjDeposit.GetRecordForIntCalc(objectDrTemp("Acno"), 1, 0, Nothing, 0, 0) Then
						If IsDBNull(lobjDeposit.Status) Or lobjDeposit.Status = 9 Then
							If pIsfromBranch = False Then
								vstrMsg = " <Font Face=Verdana size = 1.5 color =red > FAILED  " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ")</Font>"
								vstrMsg = vstrMsg & " Deposit marked as closed ! "
							Else
								vstrMsg = "FAILED  : " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ")"
								vstrMsg = vstrMsg & " Deposit marked as closed ! "
							End If
							RaiseEvent MsgInfo(vstrMsg)
						Else
							Operator_Renamed = objectDrTemp("Operator")
							' Every row is credited with pAmount, not with the row's own amount.
							' Messages also show pAmount.
							If FIPostInDaily(objectDrTemp("AgentCode"), objectDrTemp("BranchCode"), objectDrTemp("ImportDate"), pAmount, objectDrTemp("Acno"), pValueDate, , pTDBatchNumber, pCrAtuo, pDrAtuo, pAgentId, pAgentTranId, pDeviceId) Then
								' The update uses the same range, account and amount filters as
								' the fetch, so it applies to the matching rows as a set.
								lDdTrn.updateDailyDepositTransaction(pStartAgentCode, pEndAgentCode, pForDate, pBranchCode, , pAcNo, pAmount)
								If pIsfromBranch = False Then
									vstrMsg = " <Font Face=Verdana size = 1.5 color =blue > " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ") Cr. </Font>"
								Else
									vstrMsg = " " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ") Cr. "
								End If
								RaiseEvent MsgInfo(vstrMsg)
							Else
								vstrMsg = " <Font Face=Verdana size = 1.5 color =red > FAILED  " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ")</Font>"
								vstrMsg = vstrMsg & mDailyTrn.ErrorStr
								RaiseEvent MsgInfo(vstrMsg)
							End If

						End If
					Else
						If pIsfromBranch = False Then
							vstrMsg = " <Font Face=Verdana size = 1.5 color =red > FAILED  " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ")</Font>"
							vstrMsg = vstrMsg & " a/c not found in DepositMaster"
						Else
							vstrMsg = " FAILED : " & gAccountName(objectDrTemp("Acno")) & "/ " & objectDrTemp("Acno") & " - (" & pAmount & ")"
							vstrMsg = vstrMsg & " a/c not found in DepositMaster"
						End If
						RaiseEvent MsgInfo(vstrMsg)
					End If

					' The agent-level voucher is posted at the last row.
					If lDTSumTmp.Rows.Count = lngCounterTemp Then
						' FIPostInDaily has already added pAmount to the running total. Resetting
						' it here keeps the debit equal to pAmount: with one row, the total would
						' otherwise be 2 × pAmount.
						mvarCurAgentTotal = pAmount
						If lngCurrentCode <> IIf(lDTSumTmp.Rows.Count <> 0, 0, lDTSumTmp.Rows(0)("AgentCode")) Then
							If lngCurrentCode Then
								' Debits pSuspenseAcNo when it is nonzero, otherwise the agent's
								' collection account. pDrAtuo receives the voucher key.
								If FIPostInDaily(0, pBranchCode, pForDate, 0, 0, pValueDate, True, pTDBatchNumber, pCrAtuo, pDrAtuo, pAgentId, pAgentTranId, pDeviceId, pSuspenseAcNo) Then
									If pIsfromBranch = False Then
										vstrMsg = mDayAgent.AgentName + "/ in A/c " + CStr(mDayAgent.CollectionAccount) + "    " + CStr(mvarCurAgentTotal) + " Dr. "
									Else
										vstrMsg = mDayAgent.AgentName + " : in A/c " + CStr(mDayAgent.CollectionAccount) + "    " + CStr(mvarCurAgentTotal) + " Dr. "
									End If
									RaiseEvent MsgInfo(vstrMsg)
									' Agent updates are skipped when a suspense account took the
									' debit.
									If pSuspenseAcNo = 0 Then
										lDayAgent.UpdateDetailsThruEntryGen(pBranchCode, lngCurrentCode, pForDate)
									End If
								Else
									If pIsfromBranch = False Then
										vstrMsg = "Failed for Agent " + mDayAgent.AgentName + " / in A/c " + CStr(mDayAgent.CollectionAccount) + "     " + CStr(mvarCurAgentTotal) + " Dr. "
										vstrMsg = vstrMsg + mDailyTrn.ErrorStr
									Else
										vstrMsg = "Failed for Agent " + mDayAgent.AgentName + " : in A/c " + CStr(mDayAgent.CollectionAccount) + "     " + CStr(mvarCurAgentTotal) + " Dr. "
										vstrMsg = vstrMsg + mDailyTrn.ErrorStr
									End If
									RaiseEvent MsgInfo(vstrMsg)
									GenerateFIEntry = False
									' Returns False. Credits already posted for earlier rows
									' remain.
									Exit Function
								End If
							End If

							mvarCurAgentTotal = 0
							If lDTSumTmp.Rows.Count = 0 Then
								lngCurrentCode = IIf(IsDBNull(objectDrTemp("AgentCode")), 0, objectDrTemp("AgentCode"))
							End If
						End If
						' The entry date is stamped only when the debit went to the agent's
						' collection account.
						If pSuspenseAcNo = 0 Then
							UpdateDailyAgentEntryDate(pStartAgentCode, pForDate, pBranchCode)
						End If
					End If
				Next objectDrTemp
				objectDrTemp = Nothing
			Next lngAgentIndex

			lDTFinalTmp = lDTSumTmp
			' The method's final result is the outcome of updating the deposit master with pAmount
			' for pAcNo.
			GenerateFIEntry = lDdTrn.UpdateDepositMasterFI(lDTFinalTmp, pForDate, pAmount, pAcNo)
			If lDTFinalTmp.Rows.Count = 0 Then
				For Each objectDrTemp In lDTFinalTmp.Rows
					If GenerateFIEntry = True Then
						If pSuspenseAcNo = 0 Then
							GenerateFIEntry = UpdateDailyAgent(objectDrTemp("AgentCode"), pForDate, pBranchCode)
						Else
							Exit For
						End If

					Else
						Exit For
					End If
				Next
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateFIEntry", g_modName)
		Finally
		End Try
	End Function

	''' <summary>
	''' Posts one voucher through mDailyTrn. With IsForAgentEntry it posts mvarCurAgentTotal to the
	''' agent's collection account as AgentCredit. Otherwise it posts pAmount to pPartyAc as
	''' CashCredit and adds it to the running total. Both modes use the branch's working date rather
	''' than pTrnDate, and must pass IsValid and IsPassing before inserting. pErrorMessage receives
	''' the voucher's error when a check fails.
	''' </summary>
	Private Function PostInDaily(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAmount As Decimal, ByVal pPartyAc As Double, Optional ByVal IsForAgentEntry As Boolean = False, Optional ByRef pErrorMessage As String = "", Optional ByVal dblCollectionAccount As Double = 0, Optional ByVal strAgentName As String = "") As Boolean
		Dim lblnPass As Boolean
		Try
			lblnPass = True
			If mDailyTrn Is Nothing Then mDailyTrn = New bDailyTransactions
			If mDayDepCtrl Is Nothing Then mDayDepCtrl = New bDailyDepositControl
			If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent
			' The agent is looked up only when the caller supplied neither the collection account
			' nor the name, and the cached agent is a different one.
			If dblCollectionAccount = 0 AndAlso strAgentName.Trim = "" Then
				If mDayAgent.Code <> pAgentCode Then
					mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom)
					dblCollectionAccount = mDayAgent.CollectionAccount
					strAgentName = mDayAgent.AgentName
				End If
			End If

			With mDailyTrn
				' This branch ignores pAmount. The amount comes from the total accumulated by
				' earlier party credits or set by the caller.
				If IsForAgentEntry Then
					.AcNo = dblCollectionAccount
					.CrDr = TransactionNatureEnum.AgentCredit
					.TrnType = TransactionTypeEnum.InterBranch
					.TrnDate = FetchWorkingDate(pBranchCode)
					.VoucherTakenFrom = ModuleTypesEnum.enmDaily
					.VoucherType = VoucherTypesEnum.VchrDailyDeposit
					.Amount = mvarCurAgentTotal
					.Particulars = "Installment of Daily Depositor "
					.Authorised = 1
					.DenominationFlag = 1
					.BranchCode = pBranchCode
					.OperatorID = Operator_Renamed
					' Supervisor falls back to the operator when AutorisedBy is 0. The same value
					' is passed to IsPassing below.
					.Supervisor = IIf(AutorisedBy = 0, Operator_Renamed, AutorisedBy)
					.TrnProcessType = 5
					.CurrencyCode = gAcCurrency(dblCollectionAccount)
					lblnPass = False
					' The voucher must pass validation, then the passing check, and only then is
					' it inserted. lblnPass becomes True only after the insert succeeds.
					If .IsValid Then
						'' pass the transaction
						If .IsPassing(0, IIf(AutorisedBy = 0, Operator_Renamed, AutorisedBy)) Then
							'' Update the transaction
							If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
								lblnPass = True
							End If
						Else
							pErrorMessage = .ErrorStr
						End If
					Else
						pErrorMessage = .ErrorStr
					End If
				Else
					' lblnPass is still True at this point, so this test always passes.
					If lblnPass Then
						.AcNo = pPartyAc
						.CrDr = TransactionNatureEnum.CashCredit
						.TrnType = TransactionTypeEnum.InterBranch
						.TrnDate = FetchWorkingDate(pBranchCode)
						.VoucherTakenFrom = ModuleTypesEnum.enmDaily
						.VoucherType = VoucherTypesEnum.VchrDailyDeposit
						.Amount = pAmount
						.Particulars = "Installment of Daily Deposit from Agent : " & strAgentName
						.Authorised = 1
						.DenominationFlag = 1
						.BranchCode = pBranchCode
						.OperatorID = Operator_Renamed
						.Supervisor = IIf(AutorisedBy = 0, Operator_Renamed, AutorisedBy)
						.TrnProcessType = 5
						.DepositNumber = 1
						.CurrencyCode = gAcCurrency(pPartyAc)
						lblnPass = False
						If .IsValid Then
							'' pass the transaction
							If .IsPassing(0, IIf(AutorisedBy = 0, Operator_Renamed, AutorisedBy)) Then
								'' Update the transaction
								If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
									' The running total grows only by credits that were actually
									' inserted. The agent-level voucher therefore matches what was
									' credited.
									mvarCurAgentTotal = mvarCurAgentTotal + pAmount
									lblnPass = True
								Else
									pErrorMessage = .ErrorStr
								End If
							Else
								pErrorMessage = .ErrorStr
							End If
						Else
							pErrorMessage = .ErrorStr
						End If
					End If
				End If
			End With
			Return lblnPass
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PostInDaily", g_modName)
		End Try
	End Function

	''' <summary>
	''' A variant of PostInDaily with a value date and channel details. It skips IsPassing and uses
	''' the operator as supervisor. The agent entry can be redirected to pSuspenseAcNo. It returns
	''' the debit key in pDrAtuo, and the credit key and batch number in pCrAtuo and pTDBatchNumber.
	''' </summary>
	Private Function FIPostInDaily(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAmount As Decimal, ByVal pPartyAc As Double, ByVal pValueDate As Date, Optional ByVal IsForAgentEntry As Boolean = False, Optional ByRef pTDBatchNumber As Integer = 0, Optional ByRef pCrAtuo As Integer = 0, Optional ByRef pDrAtuo As Integer = 0, Optional ByVal pAgentId As Integer = 0, Optional ByVal pAgentTranId As Integer = 0, Optional ByVal pDeviceId As String = "", Optional ByVal pSuspenseAcNo As Long = 0) As Boolean
		Dim lblnPass As Boolean
		Try
			lblnPass = True
			If mDailyTrn Is Nothing Then mDailyTrn = New bDailyTransactions
			If mDayDepCtrl Is Nothing Then mDayDepCtrl = New bDailyDepositControl
			If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent
			' Unlike PostInDaily, the agent is always reloaded here when its code differs, because
			' the agent name and collection account come from mDayAgent.
			If mDayAgent.Code <> pAgentCode Then mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom)
			With mDailyTrn
				If IsForAgentEntry Then
					' A positive suspense account takes the debit in place of the collection
					' account.
					If pSuspenseAcNo > 0 Then
						.AcNo = pSuspenseAcNo
					Else
						.AcNo = mDayAgent.CollectionAccount
					End If
					.CrDr = TransactionNatureEnum.AgentCredit
					.TrnType = TransactionTypeEnum.InterBranch
					.TrnDate = FetchWorkingDate(pBranchCode)
					' A Date compared with Nothing tests for Date.MinValue. An unset value date
					' therefore falls back to the working date.
					If pValueDate = Nothing Then
						.ValueDate = .TrnDate
					Else
						.ValueDate = pValueDate
					End If
					.VoucherTakenFrom = ModuleTypesEnum.enmDDFI
					' CShort throws OverflowException for a pAgentTranId outside -32,768 to
					' 32,767, and the exception is rethrown through LANVOVEXError.
					.ChannelID = CShort(pAgentTranId)
					.CashierAuto = CInt(pAgentId)
					.TokenID = pDeviceId
					.VoucherType = VoucherTypesEnum.VchrDailyDeposit
					.Amount = mvarCurAgentTotal
					.Particulars = "Installment of Daily Depositor "
					.Authorised = 1
					.DenominationFlag = 1
					.BranchCode = pBranchCode
					.OperatorID = Operator_Renamed
					.Supervisor = Operator_Renamed
					.TrnProcessType = 5
					' The currency is looked up from the agent's collection account, whichever
					' account is debited.
					.CurrencyCode = gAcCurrency(mDayAgent.CollectionAccount)
					lblnPass = False
					If .IsValid Then
						' pDrAtuo is read from TrnAuto before the insert. The credit branch reads
						' pCrAtuo after its insert.
						pDrAtuo = .TrnAuto
						'' Update the transaction
						If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
							lblnPass = True
						End If
					End If
				Else
					If lblnPass Then
						.AcNo = pPartyAc
						.CrDr = TransactionNatureEnum.CashCredit
						.TrnType = TransactionTypeEnum.InterBranch
						.TrnDate = FetchWorkingDate(pBranchCode)
						If pValueDate = Nothing Then
							.ValueDate = .TrnDate
						Else
							.ValueDate = pValueDate
						End If
						.VoucherTakenFrom = ModuleTypesEnum.enmDDFI
						.ChannelID = CShort(pAgentTranId)
						.CashierAuto = CInt(pAgentId)
						.TokenID = pDeviceId
						.VoucherType = VoucherTypesEnum.VchrDailyDeposit
						.Amount = pAmount
						.Particulars = "Installment of Daily Deposit from Agent : " & mDayAgent.AgentName
						.Authorised = 1
						.DenominationFlag = 1
						.BranchCode = pBranchCode
						.OperatorID = Operator_Renamed
						.Supervisor = Operator_Renamed
						.TrnProcessType = 5
						.DepositNumber = 1
						.CurrencyCode = gAcCurrency(pPartyAc)
						lblnPass = False
						If .IsValid Then
							If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
								' The key and batch number are copied only after a successful
								' insert, so on failure the ByRef values are left as they were.
								pCrAtuo = .TrnAuto
								pTDBatchNumber = .TDBatchNumber
								mvarCurAgentTotal = mvarCurAgentTotal + pAmount
								lblnPass = True
							End If
						End If
					End If
				End If
			End With
			Return lblnPass
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FIPostInDaily", g_modName)
		End Try
	End Function

	''' <summary>
	''' Posts one commission voucher on pTrnDate, which the caller passes as the working date. The
	''' voucher type and text depend on pCrDr: CashCredit becomes DailyCommCredit with "Received"
	''' text, AgentCredit stays JournalVoucherCredit and names the agent. There is no passing check,
	''' and pOpr serves as both operator and supervisor.
	''' </summary>
	Private Function PostCommInDaily(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAmount As Decimal, ByVal pPartyAc As Double, ByVal pCrDr As TransactionNatureEnum, ByVal pOpr As Integer, Optional ByVal IsForAgentEntry As Boolean = False, Optional ByVal blnIsLien As Boolean = False, Optional ByVal pParticulars As String = "") As Boolean
		Dim lblnPass As Boolean
		Try
			lblnPass = True
			If mDailyTrn Is Nothing Then mDailyTrn = New bDailyTransactions
			If mDayDepCtrl Is Nothing Then mDayDepCtrl = New bDailyDepositControl
			If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent
			If mDayAgent.Code <> pAgentCode Then mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom)
			With mDailyTrn
				If lblnPass Then
					.AcNo = pPartyAc
					.CrDr = pCrDr
					.TrnType = TransactionTypeEnum.InterBranch
					.TrnDate = pTrnDate
					.VoucherTakenFrom = ModuleTypesEnum.enmDaily
					' JournalVoucherCredit stays in place unless the nature is CashCredit, which
					' switches it just below.
					.VoucherType = VoucherTypesEnum.JournalVoucherCredit

					.Amount = pAmount
					If .CrDr = TransactionNatureEnum.CashCredit Then
						.Particulars = "Commission on Daily Deposit Received "
						.VoucherType = VoucherTypesEnum.DailyCommCredit
					ElseIf .CrDr = TransactionNatureEnum.AgentCredit Then
						.Particulars = "Commission on Daily Deposit to Agent : " & mDayAgent.AgentName
					End If
					' The lien suffix and any extra text are appended after the base particulars,
					' so both can appear together.
					If blnIsLien Then
						.Particulars = .Particulars & " (For Lien Deposits)"
					End If
					If pParticulars.ToString.Trim <> "" Then
						.Particulars = .Particulars & "  " & pParticulars.ToString.Trim
					End If
					.Authorised = 1
					.DenominationFlag = 1
					.BranchCode = pBranchCode
					.OperatorID = pOpr
					.Supervisor = pOpr
					.TrnProcessType = 5
					lblnPass = False
					If .IsValid Then
						If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
							' The running total grows with each commission voucher that is posted.
							mvarCurAgentTotal = mvarCurAgentTotal + pAmount
							lblnPass = True
						End If
					End If
				End If
			End With
			Return lblnPass
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PostCommInDaily", g_modName)
		End Try
	End Function

	''' <summary>
	''' Posts one TDS voucher. It returns False and replaces ErrorStr with the voucher's error when
	''' validation or the insert fails.
	''' </summary>
	Private Function PostTDSVouchers(ByVal pAcNo As Double, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAmount As Decimal, ByVal pTDSMargin As Single, ByVal pCrDr As TransactionNatureEnum, ByVal pOpr As Integer) As Boolean
		Try
			PostTDSVouchers = True
			If mDailyTrn Is Nothing Then mDailyTrn = New bDailyTransactions
			With mDailyTrn
				.AcNo = pAcNo
				.CrDr = pCrDr
				.TrnType = TransactionTypeEnum.InterBranch
				.TrnDate = pTrnDate
				.VoucherTakenFrom = ModuleTypesEnum.enmDaily
				.VoucherType = VoucherTypesEnum.JournalVoucherCredit
				.Amount = pAmount
				' For example, a margin of 10 on 50 gives "TDS on Daily Deposit Comm @ 10 On 50".
				.Particulars = "TDS on Daily Deposit Comm @ " & pTDSMargin & " On " & pAmount
				.Authorised = 1
				.DenominationFlag = 1
				.BranchCode = pBranchCode
				.OperatorID = pOpr
				.Supervisor = pOpr
				.TrnProcessType = 5
				If .IsValid Then
					If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
					Else
						PostTDSVouchers = False
						ErrorStr = .ErrorStr
					End If
				Else
					PostTDSVouchers = False
					ErrorStr = .ErrorStr
				End If
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PostTDSVouchers", g_modName)
		End Try
	End Function

	''' <summary>
	''' Credits the security-deposit share of a commission to pPartyAc as deposit number 1, using
	''' the VchrDailyDepCommSecAcnoCr voucher type.
	''' </summary>
	Private Function PostCommForSecurityDepAcno(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAmount As Decimal, ByVal pPartyAc As Double, ByVal pOpr As Integer) As Boolean
		Dim lblnPass As Boolean
		Try
			lblnPass = True
			If mDailyTrn Is Nothing Then mDailyTrn = New bDailyTransactions
			If mDayDepCtrl Is Nothing Then mDayDepCtrl = New bDailyDepositControl
			If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent
			If mDayAgent.Code <> pAgentCode Then mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom)
			With mDailyTrn
				If lblnPass Then
					.AcNo = pPartyAc
					.DepositNumber = 1
					.CrDr = TransactionNatureEnum.CashCredit
					.TrnType = TransactionTypeEnum.InterBranch
					.TrnDate = pTrnDate
					.VoucherTakenFrom = ModuleTypesEnum.enmDaily
					.VoucherType = VoucherTypesEnum.VchrDailyDepCommSecAcnoCr
					.Amount = pAmount
					.Particulars = "Commission on Daily Deposit Received "
					.Authorised = 1
					.DenominationFlag = 1
					.BranchCode = pBranchCode
					.OperatorID = pOpr
					.Supervisor = pOpr
					.TrnProcessType = 5
					lblnPass = False
					If .IsValid Then

						If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
							' The deposit-side record is saved only after the voucher insert
							' succeeds. Its own result is not checked.
							.SaveDepositTransaction(0, False)
							lblnPass = True
						End If
					End If
				End If
			End With
			Return lblnPass
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PostCommForSecurityDepAcno", g_modName)
		End Try
	End Function

	''' <summary>
	''' Checks an agent range before entry generation. Unauthorised collection-account entries, an
	''' empty agent list or a null date return False. An agent whose field 5 date is later than
	''' pEntryGenDate returns False with Msg0422. Uncredited accounts only append Msg0423, so the
	''' result stays True.
	''' </summary>
	Public Function IsValidForEntryGeneration(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pEntryGenDate As Date) As Boolean
		Dim lDayAgent As bDailyAgent
		Dim lDTTmp As DataTable
		Dim lDD As dDailytransactions
		Dim strTemp As String
		Dim visrAgcode As String
		Dim visrTmpAgcode As Object
		Dim visrTmpTrController() As Object
		Dim lngCounter As Integer

		Try
			lDayAgent = New bDailyAgent
			lDD = New dDailytransactions
			IsValidForEntryGeneration = True

			lDayAgent = New bDailyAgent
			lDD = New dDailytransactions
			strTemp = ""
			' This check covers the whole agent range and runs before any per-agent test.
			If lDD.IsUnAuthCollAccountEntriesFound(pBranchCode, pFromAgentCode, pToAgentCode) Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0419") & "|" & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0420") & "|"
				Return False
			End If

			' GetStrings flattens the agent list into records separated by "|" with fields
			' separated by "^". An empty result returns False without a message.
			visrAgcode = CStr(GetStrings(lDayAgent.GetList(pBranchCode, GetRecordConditionEnum.All_Records), "^", "|"))
			If visrAgcode = "" Then
				Return False
			End If
			' A null entry date is rejected before any agent is examined.
			If IsDateNull(pEntryGenDate) Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0421") & "|"
				Return False
			End If
			visrTmpTrController = Split(visrAgcode, "|")
			' The loop stops at UBound − 1, so the last element after the final "|" is not
			' examined.
			For lngCounter = 0 To UBound(visrTmpTrController) - 1
				visrTmpAgcode = Split(visrTmpTrController(lngCounter), "^")
				' Field 0 is the agent code and is compared against the range through late binding
				' under Option Strict Off. Field 1 supplies the agent name for messages.
				If (visrTmpAgcode(0) >= pFromAgentCode) And visrTmpAgcode(0) <= pToAgentCode Then
					If IsDate(visrTmpAgcode(5)) Then
						' The first agent whose field 5 date is later than the entry date stops
						' the check. For example, a date of the 15th against an entry date of the
						' 10th fails with Msg0422.
						If visrTmpAgcode(5) > pEntryGenDate Then
							ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0422"), visrTmpAgcode(5), visrTmpAgcode(1)) & "|"
							Return False
						Else
							' Any remaining uncredited account appends Msg0423 for that agent, but
							' the loop continues and the result stays True.
							lDTTmp = GetListForUnCreditedAcNo(visrTmpAgcode(0), pEntryGenDate, pBranchCode, strTemp)
							If Not (lDTTmp Is Nothing) Then
								If lDTTmp.Rows.Count > 0 Then
									ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0423"), visrTmpAgcode(1)) & "|"
								End If
							End If
						End If
					End If
				End If
			Next lngCounter
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidForEntryGeneration", g_modName)
		Finally
		End Try

	End Function

	''' <summary>
	''' Checks that the agent has deposits (Msg0424 and False if none) and that the agent list is
	''' not empty. An agent whose field 4 date is on or after pDistributionDate only appends
	''' Msg0425, so the result stays True.
	''' </summary>
	Public Function IsValidForDistribution(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pDistributionDate As Date) As Boolean
		Dim lDayAgent As bDailyAgent

		Dim lDepMaster As dDepositmaster

		Dim visrAgcode As String
		Dim visrTmpAgcode As Object
		Dim visrTmpTrController() As Object
		Dim lngCounter As Integer

		Try
			lDayAgent = New bDailyAgent
			lDepMaster = New dDepositmaster

			IsValidForDistribution = True

			lDayAgent = New bDailyAgent
			lDepMaster = New dDepositmaster

			' The deposit list is fetched without status-9 records, for this branch only.
			visrAgcode = CStr(GetStrings(lDepMaster.GetListByAgentCode(pAgentCode, False, pBranchCode), "^", "|"))
			If visrAgcode = "" Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0424") & "|"
				Return False
			End If


			visrAgcode = CStr(GetStrings(lDayAgent.GetList(pBranchCode, GetRecordConditionEnum.All_Records), "^", "|"))
			If visrAgcode = "" Then
				Return False
			End If

			visrTmpTrController = Split(visrAgcode, "|")

			' As in IsValidForEntryGeneration, the last split element is not examined.
			For lngCounter = 0 To UBound(visrTmpTrController) - 1
				visrTmpAgcode = Split(visrTmpTrController(lngCounter), "^")
				If visrTmpAgcode(0) = pAgentCode Then
					If Not IsDateNull(visrTmpAgcode(4)) Then
						' Field 4 is compared only when it is not null. For example, a field 4 of
						' the 12th against a distribution date of the 12th appends Msg0425.
						If visrTmpAgcode(4) >= pDistributionDate Then
							ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0425"), visrTmpAgcode(4), visrTmpAgcode(1)) & "|"
						End If
					End If
				End If
			Next lngCounter

		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidForDistribution", g_modName)
		End Try
	End Function

	''' <summary>
	''' Returns 0 when the agent is not found. Otherwise the query is run against the agent's
	''' collection account.
	''' </summary>
	Public Function GetDistributedAmountByOtherAgents(ByVal pAgentCode As Integer, ByVal pEffDate As Object, ByVal pBranchCode As Integer) As Decimal
		Try
			Dim lObjDdTrn As New dDailyDepositTransaction
			' This local mDayAgent hides the class field, so the cached agent is not changed by
			' this call.
			Dim mDayAgent As New bDailyAgent

			Dim lngCollectionAcNo As Double


			mDayAgent = New bDailyAgent
			lObjDdTrn = New dDailyDepositTransaction

			If mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
				lngCollectionAcNo = mDayAgent.CollectionAccount
				GetDistributedAmountByOtherAgents = lObjDdTrn.GetDistributedAmountByOtherAgents(pAgentCode, pEffDate, lngCollectionAcNo)
			Else
				GetDistributedAmountByOtherAgents = 0
			End If


		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetDistributedAmountByOtherAgents", g_modName)
		End Try
	End Function
	''' <summary>
	''' Returns 0 when the agent is missing. It also returns the default 0 when the agent exists but
	''' its collection account cannot be loaded.
	''' </summary>
	Public Function GetClearBalInCollAc(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer) As Decimal
		Try
			Dim mDayAgent As New bDailyAgent,
					mAccountMaster As New bAccountMaster


			mDayAgent = New bDailyAgent
			mAccountMaster = New bAccountMaster
			If mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
				If mAccountMaster.GetRecord(mDayAgent.CollectionAccount, True) Then
					GetClearBalInCollAc = mAccountMaster.ClearBalance
				End If
			Else
				GetClearBalInCollAc = 0
			End If
			mAccountMaster = Nothing
			mDayAgent = Nothing

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetClearBalInCollAc", g_modName)
		End Try
	End Function

	Public Function IsValidForAgentCommission(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pBranchCode As Integer) As Boolean

	End Function

	''' <summary>
	''' Fills the Commission column of each row from the agent's commission pattern. The method used
	''' depends on GetBankNature and the BankShortName setting. The figure is rounded by the
	''' sub-pattern's RoundOff1 when that is positive. Returns Nothing when the query yields no
	''' rows.
	''' </summary>
	Public Function GetListForAgentCommission(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsForReport As Boolean = False, Optional ByVal fromAcType As Integer = 0, Optional ByVal toAcType As Integer = 0) As DataTable

		Dim lDDTrn As New dDailyDepositTransaction,
				lDTTmp As New DataTable,
				lObjBranch As New bBranchMaster,
				lObjBrGrade As New bBrGradeAcTypeCharges,
				lObjChrgCalc As New bChargeCalc,
				lObjCHgSubPat As New bChargesSubPattern,
				mDayAgent As New bDailyAgent

		Dim dr As DataRow

		Dim lngTmpTrnAmt As Double, lngAgCode As Double
		Dim slngTemp As Short,
				slngTmp As Short
		Dim decTrnAmt As Decimal
		Dim strComPatFor211 As String = ""
		Dim strSubPattern As String = ""
		Try
			mDayAgent = New bDailyAgent
			lDDTrn = New dDailyDepositTransaction
			lObjBrGrade = New bBrGradeAcTypeCharges
			lObjBranch = New bBranchMaster
			lObjChrgCalc = New bChargeCalc
			lObjCHgSubPat = New bChargesSubPattern

			lObjBranch.GetRecord(pBranchCode)

			' Rows are expected grouped by AgentCode, since the agent's settings are reloaded only
			' when the code changes between consecutive rows.
			lDTTmp = lDDTrn.GetListForAgentCommission(pFromAgent, pToAgent, pFromDate, pToDate, pBranchCode, pIsForReport, fromAcType, toAcType)
			If lDTTmp Is Nothing Then
				Return Nothing
			End If
			slngTemp = 0
			If lDTTmp.Rows.Count Then
				For Each dr In lDTTmp.Rows
					' slngTemp is a Short, so agent codes above 32,767 overflow at the CShort
					' below.
					If slngTemp <> dr("AgentCode") Then
						If mDayAgent.GetRecord(pBranchCode, dr("AgentCode"), GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
							lngAgCode = mDayAgent.AccountCode
							slngTmp = CShort(Me(lngAgCode))
							strSubPattern = mDayAgent.CommSubPatternNo
						End If

						slngTemp = CShort(dr("AgentCode"))
						' The default commission pattern is looked up by the branch grade, 0 and
						' 211. It is reloaded at each change of agent.
						If lObjBrGrade.GetRecord(CShort(lObjBranch.BranchGrade), CShort(0), CShort(211)) Then strComPatFor211 = lObjBrGrade.DefPatternNo
					End If

					' A lien row uses the agent's lien sub-pattern when one is set.
					If dr.IsNull("Lien") = False AndAlso dr("Lien") = 1 Then
						If (mDayAgent.CommSubPatternNoForLien) <> "" Then
							strSubPattern = mDayAgent.CommSubPatternNoForLien & ""
						End If

					End If
					' The per-month slab methods are used when GetBankNature returns 11 or 17, or
					' when BankShortName is "SNSB". Only nature 11 passes the row's installment
					' amount, and only report calls pass dr so slab details are written back.
					If GetBankNature() = 11 Then
						If pIsForReport Then
							decTrnAmt = GetCommissionForKUCB(pFromDate, pToDate, dr("AgentCode"), pBranchCode, Val(dr("Lien").ToString), strComPatFor211, strSubPattern, pIsForReport, dr, Val(dr("installmentamount") & ""))
						Else
							decTrnAmt = GetCommissionForKUCB(pFromDate, pToDate, dr("AgentCode"), pBranchCode, Val(dr("Lien").ToString), strComPatFor211, strSubPattern, , , Val(dr("installmentamount") & ""))
						End If

					ElseIf GetBankNature() = 17 Then
						If pIsForReport Then
							decTrnAmt = GetCommissionForKUCB(pFromDate, pToDate, dr("AgentCode"), pBranchCode, Val(dr("Lien").ToString), strComPatFor211, strSubPattern, pIsForReport, dr, 0)
						Else
							decTrnAmt = GetCommissionForKUCB(pFromDate, pToDate, dr("AgentCode"), pBranchCode, Val(dr("Lien").ToString), strComPatFor211, strSubPattern)
						End If
					ElseIf UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "SNSB" Then
						If pIsForReport Then
							decTrnAmt = GetCommissionForSNSB(pFromDate, pToDate, dr("AgentCode"), pBranchCode, Val(dr("Lien").ToString), strComPatFor211, strSubPattern, pIsForReport, dr)
						Else
							decTrnAmt = GetCommissionForSNSB(pFromDate, pToDate, dr("AgentCode"), pBranchCode, Val(dr("Lien").ToString), strComPatFor211, strSubPattern)
						End If
					Else
						' The fallback passes the row's TrnAmount as both amount arguments to the
						' charge calculator.
						decTrnAmt = lObjChrgCalc.GetRunTimeChgForPatternSubPattern(mDayAgent.CollectionAccount, 211, strComPatFor211, strSubPattern, lngTmpTrnAmt, dr("TrnAmount"), dr("TrnAmount"), mDayAgent.BranchCode, , , , , , , , , 0)
					End If

					' Rounding applies to whichever method produced the figure.
					If lObjCHgSubPat.GetRecord(strComPatFor211, strSubPattern) Then
						If lObjCHgSubPat.RoundOff1 > 0 Then
							decTrnAmt = AmountRoundOff(decTrnAmt, lObjCHgSubPat.RoundOff1, False)
						End If
					End If

					dr("Commission") = decTrnAmt
					slngTemp = dr("AgentCode")
				Next dr
			End If

			' An empty table is returned as Nothing, the same as a failed query.
			If lDTTmp Is Nothing Then
				Return Nothing
			Else
				If lDTTmp.Rows.Count Then
					Return lDTTmp
				Else
					Return Nothing
				End If
			End If


		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForAgentCommission", g_modName)
		Finally
		End Try
	End Function

	''' <summary>
	''' Adds commission month by month from pFromDate up to pToDate. Each month's total is turned
	''' into a daily average (divided by the window's end day), filtered to slabs whose SlabFrom
	''' does not exceed that average, and walked from the highest slab down. Example: 3,100 over 31
	''' days averages 100. With slabs 51–200 at 3% and 1–50 at 2%, the portions are 50 and 50,
	''' giving 46.50 + 31.00 = 77.50.
	''' </summary>
	Private Function GetCommissionForKUCB(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pLien As Short, ByVal vstrComPat As String, ByVal vstrComSubPat As String, Optional ByVal pIsForReport As Boolean = False, Optional ByRef dr As DataRow = Nothing, Optional ByVal mInstAmt As Decimal = 0) As Decimal
		Dim lcurAmount As Decimal
		Dim lDTTmp As DataTable
		Dim lDTTmpCom As DataTable
		Dim lDVCom As DataView
		Dim indx As Integer
		Dim lcurMonthTrnAmt As Decimal
		Dim dtStartCalcDate, dtEndCalcDate As Date

		Try
			lcurAmount = 0
			dtStartCalcDate = pFromDate
			' The first window runs from pFromDate to the last day of that month.
			dtEndCalcDate = New Date(dtStartCalcDate.Year, dtStartCalcDate.Month, Date.DaysInMonth(dtStartCalcDate.Year, dtStartCalcDate.Month))
			lDTTmpCom = New dChargeCalc().GetPatSubPatSlabs(vstrComPat, vstrComSubPat)
			' Without any slab rows, the result is 0.
			If lDTTmpCom.Rows.Count > 0 Then

				lDVCom = lDTTmpCom.DefaultView
				' A window that starts on pToDate itself is not processed.
				Do While dtStartCalcDate < pToDate
					lDTTmp = New dDailyDepositTransaction().GetListForAgentCommissionMonthWise(pAgentCode, dtStartCalcDate, dtEndCalcDate, pBranchCode, pLien, pIsForReport)
					If lDTTmp.Rows.Count > 0 And Val(lDTTmp.Rows(0)("MonthTrnAmount").ToString) > 0 Then
						' The divisor is the window's end day. That is the number of days in the
						' month, except for a final partial window that ends on pToDate: ending on
						' the 15th divides by 15.
						lDTTmp.Rows(0)("MonthTrnAmount") = Math.Round(lDTTmp.Rows(0)("MonthTrnAmount") / dtEndCalcDate.Day, 2)
						lcurMonthTrnAmt = lDTTmp.Rows(0)("MonthTrnAmount")

						' When GetBankNature returns 11, slabs are chosen by mInstAmt instead of
						' the daily average.
						If GetBankNature() = 11 Then
							lDVCom.RowFilter = "SlabFrom<=" & mInstAmt & " and EffFrom<='" & dtStartCalcDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("EN-US")) & "' and EffTo>='" & dtStartCalcDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("EN-US")) & "'"
						Else
							lDVCom.RowFilter = "SlabFrom<=" & lcurMonthTrnAmt & " and EffFrom<='" & dtStartCalcDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("EN-US")) & "' and EffTo>='" & dtStartCalcDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("EN-US")) & "'"
						End If

						' Sorting by SlabTo descending makes index 0 the slab that contains the
						' amount, and the full lower slabs follow.
						lDVCom.Sort = "SlabTo DESC"
						' A month with no matching slab stops the whole calculation, and the
						' amount accumulated so far is returned.
						If lDVCom.Count = 0 Then
							Exit Do
						End If

						' The first portion is amount − SlabFrom + 1. Later portions are full slab
						' widths, SlabTo − SlabFrom + 1.
						For indx = 0 To lDVCom.Count - 1
							If indx = 0 Then
								lcurMonthTrnAmt = lcurMonthTrnAmt - lDVCom(indx)("SlabFrom") + 1
							Else
								lcurMonthTrnAmt = lDVCom(indx)("SlabTo") - lDVCom(indx)("SlabFrom") + 1
							End If
							' Each portion is multiplied back by the day count and the percentage,
							' then rounded to 2 decimals before being added.
							lcurAmount = lcurAmount + Math.Round(lcurMonthTrnAmt * dtEndCalcDate.Day * Val(lDVCom(indx)("Percentage").ToString) / 100, 2)
							' dr ends up holding the values of the last slab walked. With the
							' descending sort, that is the lowest slab.
							If Not IsNothing(dr) Then
								dr("SlabFrom") = lDVCom(indx)("SlabFrom")
								dr("SlabTo") = lDVCom(indx)("SlabTo")
								dr("Percentage") = lDVCom(indx)("Percentage")
							End If
						Next

					End If
					' Later windows start on the 1st and end at the month end or at pToDate,
					' whichever comes first.
					dtStartCalcDate = dtStartCalcDate.AddMonths(1)
					dtStartCalcDate = New Date(dtStartCalcDate.Year, dtStartCalcDate.Month, 1)
					dtEndCalcDate = New Date(dtStartCalcDate.Year, dtStartCalcDate.Month, Date.DaysInMonth(dtStartCalcDate.Year, dtStartCalcDate.Month))
					If dtEndCalcDate > pToDate Then
						dtEndCalcDate = pToDate
					End If
				Loop


			End If
			Return lcurAmount
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetCommissionForKUCB", g_modName)
		Finally
			' The tables are cleared and disposed here. lDTTmp holds only the last month's table.
			dtStartCalcDate = Nothing
			dtEndCalcDate = Nothing
			If lDTTmp IsNot Nothing Then
				lDTTmp.Rows.Clear()
				lDTTmp.Clear()
				lDTTmp.Dispose()
				lDTTmp = Nothing
			End If
			If lDTTmpCom IsNot Nothing Then
				lDTTmpCom.Rows.Clear()
				lDTTmpCom.Clear()
				lDTTmpCom.Dispose()
				lDTTmpCom = Nothing
			End If
			lDVCom = Nothing
		End Try

	End Function

	''' <summary>
	''' Posts the commission vouchers and, only if that completes, marks the agents' rows as
	''' commission-generated. The comma list of processed agents is built by the posting method and
	''' passed on to the marking step.
	''' </summary>
	Public Function GenerateCommVoucher(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pWorkingDate As Date, ByVal pSpr As Integer, Optional ByVal fromAcType As Integer = 0, Optional ByVal toAcType As Integer = 0) As Boolean
		Dim strAgentsProcessed As String = ""
		Dim blnGenComm As Boolean = False
		Dim blnTrnCompleted As Boolean

		Try
			' When GetBankNature returns 11, precomputed commission columns are posted. Otherwise
			' commission is calculated per row.
			If GetBankNature() = 11 Then
				blnTrnCompleted = GenerateCommissionVoucherKUCB(pFromAgentCode, pToAgentCode, pBranchCode, pFromDate, pToDate, pWorkingDate, pSpr, strAgentsProcessed, fromAcType, toAcType)
			Else
				blnTrnCompleted = GenerateCommissionVoucher(pFromAgentCode, pToAgentCode, pBranchCode, pFromDate, pToDate, pWorkingDate, pSpr, strAgentsProcessed)
			End If
			' When posting is not complete, the rows stay unmarked and the method returns False.
			If blnTrnCompleted Then
				blnGenComm = MarkDailyDepTrnAsCommGen(pFromAgentCode, pToAgentCode, pBranchCode, pFromDate, pToDate, pWorkingDate, pSpr, strAgentsProcessed)
			End If
			Return blnGenComm
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateCommVoucher", g_modName)
		End Try
	End Function

	''' <summary>
	''' Works in two passes. The first computes each row's commission and builds the comma list of
	''' agent codes. The second posts the PL-side voucher, the agent's share less any
	''' security-deposit cut, the security share and the TDS pair. Requires a nonzero PLCommissionAc
	''' in the control record. Only the security-deposit posting result affects the return value.
	''' </summary>
	Private Function GenerateCommissionVoucher(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pWorkingDate As Object, ByVal pSpr As Integer, ByRef pStrAgentsProcessed As String) As Boolean
		Dim RwTmp As DataRow
		Dim blnPosted As Boolean
		Dim blnTranCompleted As Boolean
		Dim strTemp As String

		Dim lDailyDepCtrl As New bDailyDepositControl
		Dim lDayAgent As New bDailyAgent,
				lDDTrn As New dDailyDepositTransaction,
				lObjBranch As New bBranchMaster,
				lObjBrGrade As New bBrGradeAcTypeCharges,
				lObjChrgCalc As New bChargeCalc,
				lObjCHgSubPat As New bChargesSubPattern

		Dim curDrTotal, curTmp, curLienTotal As Decimal,
				dblTmpComm As Double,
				dblColTemp As Double,
				dblAgentAcNo As Double,
				lngAgCode As Short,
				sglCommSec As Single,
				sglCommSecTDS As Single,
				dblTDSAcno As Double
		Dim decTrnAmt As Decimal
		Dim blnLienTran As Boolean
		Dim lDTTmp As New DataTable,
				lngCurrentCode As Integer,
				lngCounterTemp As Integer
		Dim strComPatFor211 As String = ""
		Dim strSubPattern As String = ""

		blnTranCompleted = True

		Try
			lDailyDepCtrl = New bDailyDepositControl
			lDayAgent = New bDailyAgent
			lDDTrn = New dDailyDepositTransaction
			lObjBrGrade = New bBrGradeAcTypeCharges
			lObjBranch = New bBranchMaster
			lObjChrgCalc = New bChargeCalc
			lObjCHgSubPat = New bChargesSubPattern

			' Fetched before the control check, so it runs even if the method then stops with
			' Msg0426.
			lDTTmp = lDDTrn.GetListForAgentCommission(pFromAgentCode, pToAgentCode, pFromDate, pToDate, pBranchCode)

			lObjBranch.GetRecord(pBranchCode)

			' The control record supplies the PL account, the security margin, the TDS margin and
			' the TDS payable account.
			If lDailyDepCtrl.GetRecord(GetRecordConditionEnum.enmFromFirst, GetRecordReasonEnum.enmForAgentCom) Then
				dblColTemp = IIf(IsDBNull(lDailyDepCtrl.PLCommissionAc), 0, lDailyDepCtrl.PLCommissionAc)
				sglCommSec = lDailyDepCtrl.SecurityDepositMargin
				sglCommSecTDS = lDailyDepCtrl.TDSMargin
				dblTDSAcno = lDailyDepCtrl.TDSPayableGLAccount
			Else
				dblColTemp = 0
			End If
			' A missing or zero PL commission account stops the run before anything is posted.
			If dblColTemp = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0426") & "|"
				Return False
			End If
			' Returning Nothing from a Boolean function gives False.
			If lDTTmp Is Nothing Then
				Return Nothing
			End If
			If lDTTmp.Rows.Count Then
				For Each RwTmp In lDTTmp.Rows
					' lngCurrentCode starts at 0, so the first row always counts as a new agent.
					' Agents whose rows are not adjacent are listed again, for example "3,5,3".
					If lngCurrentCode <> RwTmp("AgentCode") Then
						If Trim(pStrAgentsProcessed) = "" Then
							pStrAgentsProcessed = RwTmp("AgentCode")
						Else
							pStrAgentsProcessed = pStrAgentsProcessed & "," & RwTmp("AgentCode")
						End If

						' The sub-pattern is chosen from the first row of each agent group. A lien
						' first row uses the agent's lien sub-pattern when one is set.
						If lDayAgent.GetRecord(pBranchCode, RwTmp("AgentCode"), GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
							dblAgentAcNo = lDayAgent.AccountCode
							lngAgCode = CShort(Me(dblAgentAcNo))
							strSubPattern = lDayAgent.CommSubPatternNo

							If RwTmp.IsNull("Lien") = False AndAlso RwTmp("Lien") = 1 Then
								If (lDayAgent.CommSubPatternNoForLien) <> "" Then
									strSubPattern = lDayAgent.CommSubPatternNoForLien
								End If

							End If

						End If

						lngCurrentCode = RwTmp("AgentCode")
						If lObjBrGrade.GetRecord(CShort(lObjBranch.BranchGrade), CShort(0), CShort(211)) Then strComPatFor211 = lObjBrGrade.DefPatternNo
					End If


					' Here only GetBankNature 11 and BankShortName "SNSB" get special
					' calculations. Nature 17 uses the fallback.
					If GetBankNature() = 11 Then
						decTrnAmt = GetCommissionForKUCB(pFromDate, pToDate, RwTmp("AgentCode"), pBranchCode, Val(RwTmp("Lien").ToString), strComPatFor211, strSubPattern, , Nothing, Val(RwTmp("installmentamount") & ""))

					ElseIf UCase(System.Configuration.ConfigurationManager.AppSettings("BankShortName") & "") = "SNSB" Then
						decTrnAmt = GetCommissionForSNSB(pFromDate, pToDate, RwTmp("AgentCode"), pBranchCode, Val(RwTmp("Lien").ToString), strComPatFor211, strSubPattern)

					Else
						decTrnAmt = lObjChrgCalc.GetRunTimeChgForPatternSubPattern(lDayAgent.CollectionAccount, 211, strComPatFor211, strSubPattern, dblTmpComm, RwTmp("TrnAmount"), RwTmp("TrnAmount"), lDayAgent.BranchCode, , , , , , , , , 0)
					End If


					If lObjCHgSubPat.GetRecord(strComPatFor211, strSubPattern) Then
						If lObjCHgSubPat.RoundOff1 > 0 Then
							decTrnAmt = AmountRoundOff(decTrnAmt, lObjCHgSubPat.RoundOff1, False)
						End If
					End If

					RwTmp("Commission") = decTrnAmt
					lngCurrentCode = RwTmp("AgentCode")
				Next
				RwTmp = Nothing
			End If
			strTemp = ""
			If lDTTmp Is Nothing Then
				Return Nothing
			Else
				If lDTTmp.Rows.Count Then
					lngCounterTemp = IIf(IsDBNull(lDTTmp.Rows(0)("AgentCode")), 0, lDTTmp.Rows(0)("AgentCode"))

					' The posting pass reloads the agent for every row.
					For Each RwTmp In lDTTmp.Rows

						curDrTotal = 0
						curTmp = 0
						curLienTotal = 0
						' Lien rows add the lien suffix to the voucher particulars.
						If Not RwTmp.IsNull("Lien") AndAlso RwTmp("Lien") = 1 Then
							blnLienTran = True
						Else
							blnLienTran = False
						End If

						RaiseEvent ProcessAcNo(RwTmp("AgentCode"))

						If lDayAgent.GetRecord(pBranchCode, RwTmp("AgentCode"), GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
							' Agents without an account code get Msg0428 and no vouchers.
							If IsDBNull(lDayAgent.AccountCode) Or lDayAgent.AccountCode = 0 Then
								RaiseEvent MsgInfo(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0428"), lDayAgent.AgentName))
							Else
								' The full commission is posted to the PL commission account as
								' AgentCredit before the split.
								blnPosted = PostCommInDaily(RwTmp("AgentCode"), RwTmp("BranchCode"), pWorkingDate, RwTmp("Commission"), dblColTemp, TransactionNatureEnum.AgentCredit, pSpr, , blnLienTran)
								If blnPosted Then
									curLienTotal = RwTmp("Commission")
									curDrTotal = AmountRoundOff(curLienTotal, 1, False)

									If Not IsDBNull(RwTmp("SecurityDepAcno")) Then
										If sglCommSec > 0 Then
											' For example, commission 100 with a 10% margin leaves
											' 90 after AmountRoundOff for the agent. The 10
											' difference goes to the security deposit account.
											curLienTotal = curLienTotal - ((curLienTotal * sglCommSec) / 100)
											curLienTotal = AmountRoundOff(curLienTotal, 1, False)

											curTmp = RwTmp("Commission") - curLienTotal
											RwTmp("Commission") = curLienTotal
										End If
									End If
									' The agent's account receives the commission net of the
									' security share, as CashCredit.
									blnPosted = PostCommInDaily(lDayAgent.Code, pBranchCode, pWorkingDate, RwTmp("Commission"), lDayAgent.AccountCode, TransactionNatureEnum.CashCredit, pSpr, , blnLienTran)
									If curTmp > 0 Then
										If Not IsDBNull(RwTmp("SecurityDepAcno")) Then
											blnPosted = PostCommForSecurityDepAcno(lDayAgent.Code, pBranchCode, pWorkingDate, curTmp _
													 , lDayAgent.SecurityDepAcno, pSpr)
											blnTranCompleted = blnPosted
										End If
									End If
									' TDS is taken from the full rounded commission, not from the
									' net share. For example, 5% of 100 gives two vouchers of 5:
									' one on the agent account and one on the TDS account.
									If sglCommSecTDS > 0 And dblTDSAcno > 0 Then
										If lDayAgent.TDSApplicable = YesNoEnum.Yes Then
											curDrTotal = (curDrTotal * sglCommSecTDS) / 100
											curDrTotal = AmountRoundOff(curDrTotal, 1, False)
											PostTDSVouchers(lDayAgent.AccountCode, pBranchCode, pWorkingDate, curDrTotal, sglCommSecTDS, TransactionNatureEnum.AgentCredit, pSpr)
											PostTDSVouchers(dblTDSAcno, pBranchCode, pWorkingDate, curDrTotal, sglCommSecTDS, TransactionNatureEnum.CashCredit, pSpr)
										End If
									End If

								End If

								' The success message and agent list are driven by the last
								' posting that ran for this row.
								If blnPosted Then
									RaiseEvent MsgInfo(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0427"), lDayAgent.AgentName))
									If strTemp = "" Then
										strTemp = lDayAgent.Code
									Else
										strTemp = strTemp & "," & lDayAgent.Code
									End If
								End If
							End If
						End If

						If lngCounterTemp <> IIf(lDTTmp.Rows.Count <> 0, 0, lDTTmp.Rows(0)("AgentCode")) Then
							If lDTTmp.Rows.Count = 0 Then
								lngCounterTemp = IIf(IsDBNull(RwTmp("AgentCode")), 0, RwTmp("AgentCode"))
							End If
						End If
					Next

				End If

			End If
			lDailyDepCtrl = Nothing
			lDayAgent = Nothing
			lObjCHgSubPat = Nothing

			Return blnTranCompleted
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateCommissionVoucher", g_modName)
		End Try
	End Function

	''' <summary>
	''' Marks the processed agents' rows for the period as commission-generated. When GetBankNature
	''' returns 11, the variant that also takes the branch code is used.
	''' </summary>
	Public Function MarkDailyDepTrnAsCommGen(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pWorkingDate As Date, ByVal pSpr As Integer, ByVal pStrAgentsProcessed As String) As Boolean
		Dim lObjDDTrn As New dDailyDepositTransaction,
				lDTTmp As New DataTable
		Try
			lObjDDTrn = New dDailyDepositTransaction

			If GetBankNature() = 11 Then
				MarkDailyDepTrnAsCommGen = lObjDDTrn.MarkDailyDepTrnAsCommGenBRISAREL(pStrAgentsProcessed, pFromDate, pToDate, pBranchCode)
			Else
				MarkDailyDepTrnAsCommGen = lObjDDTrn.MarkDailyDepTrnAsCommGen(pStrAgentsProcessed, pFromDate, pToDate)
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "MarkDailyDepTrnAsCommGen", g_modName)
		End Try
	End Function

	''' <summary>
	''' For each row whose deposit is found and whose status is not 9, adds TransactionAmount to
	''' DepositAmount, sets the paid date and increments PaidInstallment by 1. Update results are
	''' not checked, and the method returns True.
	''' </summary>
	Private Function UpdateDepositMaster(ByVal pRsTmp As DataTable, ByVal pForDate As Date) As Boolean
		Dim rs As DataRow
		Dim lobjDeposit As New bDepositMaster
		Try
			lobjDeposit = New bDepositMaster
			For Each rs In pRsTmp.Rows

				With lobjDeposit
					If .GetRecord(rs("Acno")) Then
						If lobjDeposit.Status <> 9 Then
							.DepositAmount = .DepositAmount + rs("TransactionAmount")
							.InstallmentPaidDate = pForDate
							.PaidInstallment = .PaidInstallment + 1
							If .InsertUpdateRecord(DataUpdateEnum.Update) Then
							End If
						End If
					End If
				End With
			Next
			UpdateDepositMaster = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateDepositMaster", g_modName)

		End Try

	End Function
	''' <summary>
	''' Sets the agent's LastCreditDate and saves the record. The method returns True even when the
	''' agent is not found.
	''' </summary>
	Private Function UpdateDailyAgent(ByVal pAgentCode As Integer, ByVal pEntryDate As Object, ByVal pBranchCode As Integer) As Boolean
		Try
			With mDayAgent
				If .GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
					.LastCreditDate = pEntryDate
					' IsForBalanceUpdate is set only for the duration of this one save.
					.IsForBalanceUpdate = True
					.InsertUpdateRecord(DataUpdateEnum.Update)
					.IsForBalanceUpdate = False
				End If
			End With
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateDailyAgent", g_modName)
		End Try
	End Function

	''' <summary>
	''' Stamps the agent's EntryDate. Used by GenerateFIEntry after the agent-level voucher is
	''' posted.
	''' </summary>
	Private Function UpdateDailyAgentEntryDate(ByVal pAgentCode As Integer, ByVal pEntryDate As Object, ByVal pBranchCode As Integer) As Boolean
		Dim blnCreated As Boolean
		Try
			' In a single-line If, the statements joined by the colon are all conditional.
			' blnCreated is therefore True only when this call created the agent object, and that
			' object is discarded afterwards.
			If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent : blnCreated = True
			With mDayAgent
				If .GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
					.EntryDate = pEntryDate
					.IsForBalanceUpdate = True
					.InsertUpdateRecord(DataUpdateEnum.Update)
					.IsForBalanceUpdate = False
				End If
			End With
			If blnCreated Then mDayAgent = Nothing
			Return True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateDailyAgentEntryDate", g_modName)
		End Try
	End Function

	''' <summary>
	''' Computes the commission to reverse on a premature closure, returned in pCurReverseCommAmt.
	''' When pblnPostVch is set, it posts AgentCredit on the agent's account and then CashCredit on
	''' the control record's PL account. Posting failures only append Msg0435 and the voucher error
	''' to ErrorStr; the return value set at the start stays True.
	''' </summary>
	Public Function ReverseCommOnPremature(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pCurPrematAmount As Decimal, ByRef pCurReverseCommAmt As Decimal, Optional ByRef pOpr As Integer = 0, Optional ByRef pTrnDate As Object = Nothing, Optional ByRef pblnPostVch As Boolean = False) As Boolean
		Dim lngAgCode As Double, lngPLAcNo As Double
		Dim objDailyDepCtrl As bDailyDepositControl, objDailyAgent As bDailyAgent
		Dim objBranchMaster As bBranchMaster, objBrGradeACTypeCharges As bBrGradeAcTypeCharges, objChargeCalc As bChargeCalc
		Dim mDepositMaster As bDepositMaster

		Dim lngAgentTypeCode As Short, lngAgentCode As Integer
		Dim strDefPatternNo As String = ""
		Dim mPatternNo As String = ""
		Dim blnPostedInRes As Boolean
		Try

			mDepositMaster = New bDepositMaster
			objDailyDepCtrl = New bDailyDepositControl
			objDailyAgent = New bDailyAgent
			objBranchMaster = New bBranchMaster
			objBrGradeACTypeCharges = New bBrGradeAcTypeCharges
			objChargeCalc = New bChargeCalc
			lngAgentTypeCode = 0

			mDepositMaster = New bDepositMaster
			objDailyDepCtrl = New bDailyDepositControl
			objDailyAgent = New bDailyAgent
			objBranchMaster = New bBranchMaster
			objBrGradeACTypeCharges = New bBrGradeAcTypeCharges
			objChargeCalc = New bChargeCalc
			ReverseCommOnPremature = True
			'*******************************GETTING PARAMETER DETAILS
			If objDailyDepCtrl.GetRecord(GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
				If objDailyDepCtrl.PremPtyRecPLAc = 0 Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0429") & "|"
					Return False
				End If
			Else
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0430") & "|"
				Return False
			End If

			'*************************GETTING OTHER DETAILS REFERENCE
			With mDepositMaster
				' The deposit's Agent field gives the agent whose commission is reversed.
				If .GetRecord(pAcNo) Then
					lngAgentCode = .Agent
				Else
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0431") & "|"
					Return False
				End If
			End With

			If Not objDailyAgent.GetRecord(pBranchCode, lngAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0432") & "|"
				Return False
			Else
				mPatternNo = objDailyAgent.CommPattern
				lngAgCode = objDailyAgent.AccountCode
				lngAgentTypeCode = CShort(Me(objDailyAgent.CollectionAccount))
				If objBranchMaster.GetRecord(pBranchCode) Then
				Else
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0433") & "|"
					Return False
				End If
			End If

			' When no grade charge row is found, strDefPatternNo stays empty and is passed as it
			' is.
			If objBrGradeACTypeCharges.GetRecord(CShort(objBranchMaster.BranchGrade), lngAgentTypeCode, CShort(211)) Then
				strDefPatternNo = objBrGradeACTypeCharges.DefPatternNo
			End If

			' The reversal amount comes from the default pattern, the agent's CommPattern and the
			' constant 2400.
			pCurReverseCommAmt = objChargeCalc.GetReverseCommOnDailyDeposit(strDefPatternNo, mPatternNo, 2400)
			'************************POSTING COMMISSION REVERSAL VOUCHERS
			If pblnPostVch Then
				' A zero or negative amount posts nothing and returns True.
				If pCurReverseCommAmt <= 0 Then
					Return True
				End If

				' Posting requires an operator. A zero operator fails with Msg0434.
				If pOpr = 0 Then
					ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0434") & "|"
					Return False
				End If
				lngPLAcNo = objDailyDepCtrl.PremPtyRecPLAc

				With mDailyTrn
					'POSTING IN AGENT ACCOUNT
					.AcNo = lngAgCode
					.CrDr = TransactionNatureEnum.AgentCredit
					.TrnType = 15
					.TrnDate = pTrnDate
					.VoucherTakenFrom = ModuleTypesEnum.enmDaily
					.VoucherType = VoucherTypesEnum.JournalVoucherCredit
					.Amount = pCurReverseCommAmt
					.Particulars = "Commission Reversal from Agent : " & mDayAgent.AgentName & " Deposit A/c. = " & pAcNo
					.Authorised = 1
					.DenominationFlag = 1
					.BranchCode = pBranchCode
					.OperatorID = pOpr
					.TrnProcessType = 5
					blnPostedInRes = False
					If .IsValid Then
						If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
							blnPostedInRes = True
						Else
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0435") & .ErrorStr & "|"
							blnPostedInRes = False
						End If
					Else
						ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0435") & .ErrorStr & "|"
						blnPostedInRes = False
					End If

					' The PL voucher is posted only after the agent voucher succeeds, so the PL
					' side is never posted alone.
					If blnPostedInRes = True Then
						'POSTING IN PL AGAINST PREMATURE RECEIVED
						.AcNo = lngPLAcNo
						.CrDr = TransactionNatureEnum.CashCredit
						.TrnType = 15
						.TrnDate = pTrnDate
						.VoucherTakenFrom = ModuleTypesEnum.enmDaily
						.VoucherType = VoucherTypesEnum.JournalVoucherCredit
						.Amount = pCurReverseCommAmt
						.Particulars = "Commission Reversed - Premature Withdrawal for Deposit A/c. = " & pAcNo
						.Authorised = 1
						.DenominationFlag = 1
						.BranchCode = pBranchCode
						.OperatorID = pOpr
						.TrnProcessType = 5
						If .IsValid Then
							If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
								blnPostedInRes = True
							Else
								ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0435") & .ErrorStr & "|"
								blnPostedInRes = False
							End If
						Else
							ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0435") & .ErrorStr & "|"
							blnPostedInRes = False
						End If

					End If

				End With
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "ReverseCommOnPremature", g_modName)
		Finally
			objDailyDepCtrl = Nothing
			objDailyAgent = Nothing
			objBranchMaster = Nothing
			objBrGradeACTypeCharges = Nothing
			objChargeCalc = Nothing
			mDepositMaster = Nothing
		End Try
	End Function

	''' <summary>
	''' An empty result is returned as Nothing.
	''' </summary>
	Public Function GetPendingEntriesOfComm(ByVal pAgentCode As Integer, pBranchCode As Integer) As DataTable
		Try
			Dim lObjDDTrn As New dDailyDepositTransaction,
					lDTTmp As New DataTable

			lObjDDTrn = New dDailyDepositTransaction
			lDTTmp = lObjDDTrn.GetPendingEntriesOfComm(pAgentCode, pBranchCode)
			If lDTTmp Is Nothing OrElse lDTTmp.Rows.Count = 0 Then
				Return Nothing
			Else
				Return lDTTmp
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetPendingEntriesOfComm", g_modName)
		End Try
	End Function

	''' <summary>
	''' Inserts one row built from the current properties. When pblnInsAsAuthorised is False, the
	''' row is saved with Status 9 and the operator as supervisor. On success Msg0436 with the
	''' account number is appended to ErrorStr.
	''' </summary>
	Public Function InsertFromPDAAsAuthorised(ByVal pStrIns As String, Optional ByVal pblnInsAsAuthorised As Boolean = True) As Boolean
		Dim lobjAccess As dDailyDepositTransaction

		Try

			Dim rsTmp As DataRow

			lobjAccess = New dDailyDepositTransaction

			rsMain = New DataTable
			' If GetRecord(0) finds a row, FillProperties overwrites the properties the caller
			' set.
			GetRecord(0)

			rsTmp = rsMain.NewRow()
			rsMain.Rows.Add(rsTmp)

			' An authorised insert keeps the Status and Supervisor already in the properties.
			If pblnInsAsAuthorised Then
			Else
				Status = 9
				Supervisor = Operator_Renamed
			End If

			' FillRs writes Rows(0). That is the blank row just added only when GetRecord(0)
			' returned no rows.
			FillRs()

			InsertFromPDAAsAuthorised = lobjAccess.InsertUpdateRecordFromPDA(rsMain)

			' Success also leaves a message in ErrorStr, so callers reading ErrorStr see it after
			' a successful insert.
			If InsertFromPDAAsAuthorised Then
				ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0436"), Acno) & "|"
			End If

		Catch ex As System.Exception
			Throw LANVOVEXError(ex, "InsertFromPDAAsAuthorised", g_modName)
		Finally
		End Try
	End Function

	''' <summary>
	''' Forwards the agent, account type, branch and date to the deposit-master query and returns
	''' its table unchanged.
	''' </summary>
	Public Function GetListForAgentNdate(ByVal plngAgCode As Integer, ByVal plngAcType As Integer, ByVal plngBrCode As Integer, ByVal pVarTrnDate As Date) As DataTable
		Try
			Dim lobjDepMasCollector As New dDepositmaster,
					lDTTmp As New DataTable

			lobjDepMasCollector = New dDepositmaster

			lDTTmp = lobjDepMasCollector.GetDailyDepListForAgCodeNacType(plngAgCode, plngAcType, plngBrCode, pVarTrnDate)
			GetListForAgentNdate = lDTTmp

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForAgentNdate", g_modName)
		End Try
	End Function

	''' <summary>
	''' The next account number for the agent, branch and account type comes from the deposit-master
	''' data layer.
	''' </summary>
	Public Function GetNextAcNoForAgCode(ByVal pAgCode As Integer, ByVal pBrCode As Integer, ByVal pAcType As Integer) As Double
		Try
			Dim lobjdepmaster As New dDepositmaster

			lobjdepmaster = New dDepositmaster
			GetNextAcNoForAgCode = lobjdepmaster.GetNextAcNoForAgCode(pAgCode, pBrCode, pAcType)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetNextAcNoForAgCode", g_modName)
		End Try

	End Function

	''' <summary>
	''' The agent code is a Short here, so codes above 32,767 cannot be passed.
	''' </summary>
	Public Function GetListByAgentCode(ByVal pIntAgentCode As Short, Optional ByVal pblnGetStatus9Rec As Boolean = False, Optional ByVal pBranchCode As Integer = 0) As DataTable
		Try
			Dim lDTTmp As New DataTable,
					lobjDepMaster As New dDepositmaster

			lobjDepMaster = New dDepositmaster

			lDTTmp = lobjDepMaster.GetListByAgentCode(pIntAgentCode, pblnGetStatus9Rec, pBranchCode)

			GetListByAgentCode = lDTTmp

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListByAgentCode", g_modName)
		End Try
	End Function

	''' <summary>
	''' An empty result is returned as Nothing. The default entry state is 0.
	''' </summary>
	Public Function GetPendingEntriesForAcNo(ByVal pStartDate As Date, ByVal pEndDate As Date, ByVal pStAcNo As Double, ByVal pEndAcNo As Double, Optional ByVal pDailyDepState As DailyDepEntryStateEnum = 0) As DataTable
		Dim lDTTmp As New DataTable
		Dim lObjDDTrn As New dDailyDepositTransaction
		Try
			lObjDDTrn = New dDailyDepositTransaction
			lDTTmp = lObjDDTrn.GetPendingEntriesForAcNo(pStartDate, pEndDate, pStAcNo, pEndAcNo, pDailyDepState)
			If lDTTmp Is Nothing OrElse lDTTmp.Rows.Count = 0 Then
				Return Nothing
			Else
				Return lDTTmp
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetPendingEntriesForAcNo", g_modName)
		Finally
			lObjDDTrn = Nothing
			lDTTmp = Nothing
		End Try
	End Function

	''' <summary>
	''' Deletes through the data layer by branch, agent, entry date, transaction date and status,
	''' and returns its result.
	''' </summary>
	Public Function DeleteEntriesBeforeUpdateData(ByVal pBranchCode As Integer, ByVal pAgentCode As Integer, ByVal pEntryDate As Date, ByVal pTrnDate As Date, ByVal pStatus As Short) As Boolean
		Dim lobjddtrn As New dDailyDepositTransaction
		Try
			lobjddtrn = New dDailyDepositTransaction
			DeleteEntriesBeforeUpdateData = lobjddtrn.DeleteEntriesBeforeUpdateData(pBranchCode, pAgentCode, pEntryDate, pTrnDate, pStatus)

			lobjddtrn = Nothing
		Catch ex As Exception
			Throw LANVOVEXError(ex, "DeleteEntriesBeforeUpdateData", g_modName)
		End Try
	End Function

	''' <summary>
	''' Unlike GetCommissionForKUCB, this uses the month's total rather than a daily average. Slabs
	''' are walked upward from SlabFrom, each portion is capped by what remains, and the walk stops
	''' when nothing remains. Example: 300 with slabs 1–100 at 1%, 101–250 at 2% and 251–500 at 3%
	''' gives portions 100, 150 and 50, for 1.00 + 3.00 + 1.50 = 5.50.
	''' </summary>
	Private Function GetCommissionForSNSB(ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pLien As Short, ByVal vstrComPat As String, ByVal vstrComSubPat As String, Optional ByVal pIsForReport As Boolean = False, Optional ByRef dr As DataRow = Nothing) As Decimal
		Dim lcurAmount As Decimal
		Dim lDTTmp As DataTable
		Dim lDTTmpCom As DataTable
		Dim lDVCom As DataView
		Dim indx As Integer
		Dim lcurMonthTrnAmt As Decimal
		Dim dtStartCalcDate, dtEndCalcDate As Date
		Dim lcurTrnAmt As Decimal = 0, lcurTotalTrnAmt As Decimal

		Try
			lcurAmount = 0
			dtStartCalcDate = pFromDate
			dtEndCalcDate = New Date(dtStartCalcDate.Year, dtStartCalcDate.Month, Date.DaysInMonth(dtStartCalcDate.Year, dtStartCalcDate.Month))
			lDTTmpCom = New dChargeCalc().GetPatSubPatSlabs(vstrComPat, vstrComSubPat)
			If lDTTmpCom.Rows.Count > 0 Then

				lDVCom = lDTTmpCom.DefaultView
				' Months are windowed as in GetCommissionForKUCB, and a month with no matching
				' slab ends the loop.
				Do While dtStartCalcDate < pToDate
					lDTTmp = New dDailyDepositTransaction().GetListForAgentCommissionMonthWise(pAgentCode, dtStartCalcDate, dtEndCalcDate, pBranchCode, pLien, pIsForReport)
					If lDTTmp.Rows.Count > 0 And Val(lDTTmp.Rows(0)("MonthTrnAmount").ToString) > 0 Then
						lcurMonthTrnAmt = lDTTmp.Rows(0)("MonthTrnAmount")
						' lcurTotalTrnAmt is the amount still to be assigned to slabs and shrinks
						' as portions are taken.
						lcurTotalTrnAmt = GetDecimalValue(lDTTmp.Rows(0)("MonthTrnAmount"))
						lDVCom.RowFilter = "SlabFrom<=" & lcurMonthTrnAmt & " and EffFrom<='" & dtStartCalcDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("EN-US")) & "' and EffTo>='" & dtStartCalcDate.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("EN-US")) & "'"

						' Ascending SlabFrom puts the lowest slab first.
						lDVCom.Sort = "Slabfrom "
						If lDVCom.Count = 0 Then
							Exit Do
						End If

						' The first portion is capped at the first slab's SlabTo. Later portions
						' are capped at the slab width or at what remains, whichever is smaller.
						For indx = 0 To lDVCom.Count - 1
							If indx = 0 Then
								If (lcurTotalTrnAmt - GetDecimalValue(lDVCom(indx)("Slabto"))) < 0 Then
									lcurMonthTrnAmt = lcurMonthTrnAmt
								Else
									lcurMonthTrnAmt = GetDecimalValue(lDVCom(indx)("Slabto"))
								End If
							Else
								lcurTrnAmt = lDVCom(indx)("SlabTo") - lDVCom(indx)("SlabFrom") + 1
								If (lcurTotalTrnAmt - lcurTrnAmt) < 0 Then
									lcurMonthTrnAmt = lcurTotalTrnAmt
								Else
									lcurMonthTrnAmt = lcurTrnAmt
								End If
							End If
							' Each portion is taken off the remaining amount before its commission
							' is added.
							lcurTotalTrnAmt = lcurTotalTrnAmt - lcurMonthTrnAmt

							' The percentage applies to the portion directly, with no day
							' multiplier, and the result is rounded to 2 decimals.
							lcurAmount = lcurAmount + Math.Round(lcurMonthTrnAmt * Val(lDVCom(indx)("Percentage").ToString) / 100, 2)
							If Not IsNothing(dr) Then
								dr("SlabFrom") = lDVCom(indx)("SlabFrom")
								dr("SlabTo") = lDVCom(indx)("SlabTo")
								dr("Percentage") = lDVCom(indx)("Percentage")
							End If
							' The walk stops once the month's total has been fully assigned to
							' slabs.
							If lcurTotalTrnAmt <= 0 Then
								Exit For
							End If
						Next

					End If
					dtStartCalcDate = dtStartCalcDate.AddMonths(1)
					dtStartCalcDate = New Date(dtStartCalcDate.Year, dtStartCalcDate.Month, 1)
					dtEndCalcDate = New Date(dtStartCalcDate.Year, dtStartCalcDate.Month, Date.DaysInMonth(dtStartCalcDate.Year, dtStartCalcDate.Month))
					If dtEndCalcDate > pToDate Then
						dtEndCalcDate = pToDate
					End If
				Loop


			End If
			Return lcurAmount
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetCommissionForKUCB", g_modName)
		Finally
			dtStartCalcDate = Nothing
			dtEndCalcDate = Nothing
			If lDTTmp IsNot Nothing Then
				lDTTmp.Rows.Clear()
				lDTTmp.Clear()
				lDTTmp.Dispose()
				lDTTmp = Nothing
			End If
			If lDTTmpCom IsNot Nothing Then
				lDTTmpCom.Rows.Clear()
				lDTTmpCom.Clear()
				lDTTmpCom.Dispose()
				lDTTmpCom = Nothing
			End If
			lDVCom = Nothing
		End Try

	End Function
	''' <summary>
	''' pIsForDetRep = 0 selects the summary query; any other value selects the detail-report query.
	''' An empty result becomes Nothing.
	''' </summary>
	Public Function GetListForAgentCommissionKUCB(ByVal pFromAgent As Integer, ByVal pToAgent As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pBranchCode As Integer, Optional ByVal pIsForReport As Boolean = False, Optional ByVal fromAcType As Integer = 0, Optional ByVal toAcType As Integer = 0, Optional ByVal pIsForDetRep As Short = 0, Optional ByVal CheckexcessBal As Boolean = False) As DataTable

		Dim lDDTrn As New dDailyDepositTransaction,
				lDTTmp As New DataTable

		Try

			lDDTrn = New dDailyDepositTransaction

			' CheckexcessBal is forwarded to both queries unchanged.
			If pIsForDetRep = 0 Then
				lDTTmp = lDDTrn.GetListForAgentCommissionMonthWiseBRISAREL(pFromAgent, pToAgent, pFromDate, pToDate, pBranchCode, pIsForReport, fromAcType, toAcType, CheckexcessBal)
			Else
				lDTTmp = lDDTrn.GetListForAgentCommissionMonthWiseBRISARELForDetailRep(pFromAgent, pToAgent, pFromDate, pToDate, pBranchCode, pIsForReport, fromAcType, toAcType, CheckexcessBal)
			End If
			If lDTTmp Is Nothing Then
				Return Nothing
			End If
			If lDTTmp IsNot Nothing Then
				If lDTTmp.Rows.Count Then
					Return lDTTmp
				Else
					Return Nothing
				End If
			End If



		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetListForAgentCommissionKUCB", g_modName)
		Finally
		End Try
	End Function
	''' <summary>
	''' Commission amounts arrive precomputed in the Liencommission, Commission1 and Commission2
	''' columns. The first pass only builds the agent list. The second pass posts through
	''' PostCommInDailyKUCB and then the security and TDS vouchers. When the query returns Nothing,
	''' nothing is posted and the method returns True.
	''' </summary>
	Private Function GenerateCommissionVoucherKUCB(ByVal pFromAgentCode As Integer, ByVal pToAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pFromDate As Object, ByVal pToDate As Object, ByVal pWorkingDate As Object, ByVal pSpr As Integer, ByRef pStrAgentsProcessed As String, Optional ByVal fromAcType As Integer = 0, Optional ByVal toAcType As Integer = 0) As Boolean
		Dim RwTmp As DataRow
		Dim blnPosted As Boolean
		Dim blnTranCompleted As Boolean
		Dim strTemp As String

		Dim lDailyDepCtrl As New bDailyDepositControl
		Dim lDayAgent As New bDailyAgent,
				lDDTrn As New dDailyDepositTransaction,
				lObjBranch As New bBranchMaster,
				lObjBrGrade As New bBrGradeAcTypeCharges,
				lObjChrgCalc As New bChargeCalc,
				lObjCHgSubPat As New bChargesSubPattern

		Dim curDrTotal, curTmp, curLienTotal As Decimal
		Dim dblColTemp As Double,
				sglCommSec As Single,
				sglCommSecTDS As Single,
				dblTDSAcno As Double
		Dim lDTTmp As New DataTable,
				lngCurrentCode As Integer,
				lngCounterTemp As Integer
		Dim strComPatFor211 As String = ""
		Dim strSubPattern As String = ""

		blnTranCompleted = True

		Try
			lDailyDepCtrl = New bDailyDepositControl
			lDayAgent = New bDailyAgent
			lDDTrn = New dDailyDepositTransaction
			lObjBranch = New bBranchMaster
			lObjBrGrade = New bBrGradeAcTypeCharges
			lObjChrgCalc = New bChargeCalc
			lObjCHgSubPat = New bChargesSubPattern

			' The account-type range is passed, but the report flag is left at its default.
			lDTTmp = lDDTrn.GetListForAgentCommissionMonthWiseBRISAREL(pFromAgentCode, pToAgentCode, pFromDate, pToDate, pBranchCode, , fromAcType, toAcType)

			lObjBranch.GetRecord(pBranchCode)

			If lDailyDepCtrl.GetRecord(GetRecordConditionEnum.enmFromFirst, GetRecordReasonEnum.enmForAgentCom) Then
				dblColTemp = IIf(IsDBNull(lDailyDepCtrl.PLCommissionAc), 0, lDailyDepCtrl.PLCommissionAc)
				sglCommSec = lDailyDepCtrl.SecurityDepositMargin
				sglCommSecTDS = lDailyDepCtrl.TDSMargin
				dblTDSAcno = lDailyDepCtrl.TDSPayableGLAccount
			Else
				dblColTemp = 0
			End If
			If dblColTemp = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0426") & "|"
				Return False
			End If
			' A Nothing table skips both passes.
			If lDTTmp Is Nothing Then
			Else
				If lDTTmp.Rows.Count Then
					' This pass only collects agent codes into pStrAgentsProcessed for the marking
					' step.
					For Each RwTmp In lDTTmp.Rows
						If lngCurrentCode <> RwTmp("AgentCode") Then
							If Trim(pStrAgentsProcessed) = "" Then
								pStrAgentsProcessed = RwTmp("AgentCode")
							Else
								pStrAgentsProcessed = pStrAgentsProcessed & "," & RwTmp("AgentCode")
							End If

							lngCurrentCode = RwTmp("AgentCode")
						End If

						lngCurrentCode = RwTmp("AgentCode")
					Next
					RwTmp = Nothing
				End If
			End If
			strTemp = ""
			If lDTTmp Is Nothing Then
			Else
				If lDTTmp.Rows.Count Then
					lngCounterTemp = IIf(IsDBNull(lDTTmp.Rows(0)("AgentCode")), 0, lDTTmp.Rows(0)("AgentCode"))
					For Each RwTmp In lDTTmp.Rows
						curDrTotal = 0
						curTmp = 0
						curLienTotal = 0

						RaiseEvent ProcessAcNo(RwTmp("AgentCode"))

						If lDayAgent.GetRecord(pBranchCode, RwTmp("AgentCode"), GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom) Then
							If IsDBNull(lDayAgent.AccountCode) Or lDayAgent.AccountCode = 0 Then
								RaiseEvent MsgInfo(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0428"), lDayAgent.AgentName))
							Else
								' Posts the sum of the three columns to the PL account, then
								' credits each nonzero part to the agent's account. Slab1 is
								' passed only for the voucher text.
								blnPosted = PostCommInDailyKUCB(RwTmp("AgentCode"), RwTmp("BranchCode"), pWorkingDate, Val(RwTmp("Liencommission") & ""), Val(RwTmp("Commission1") & ""), Val(RwTmp("Commission2") & ""), dblColTemp, TransactionNatureEnum.AgentCredit, pSpr, lDayAgent.AccountCode, False, Val(RwTmp("Slab1") & ""))
								If blnPosted Then
									' The security and TDS figures start from the sum of all three
									' commission columns.
									curLienTotal = Val(RwTmp("Liencommission") & "") + Val(RwTmp("Commission1") & "") + Val(RwTmp("Commission2") & "")
									curDrTotal = AmountRoundOff(curLienTotal, 1, False)
									' curTmp is the Liencommission column less the reduced total.
									' Only a positive difference is posted to the security deposit
									' account.
									If Not IsDBNull(RwTmp("SecurityDepAcno")) Then
										If sglCommSec > 0 Then
											curLienTotal = curLienTotal - ((curLienTotal * sglCommSec) / 100)
											curLienTotal = AmountRoundOff(curLienTotal, 1, False)
											curTmp = RwTmp("Liencommission") - curLienTotal
											RwTmp("Liencommission") = curLienTotal
										End If
									End If

									' Only the security-deposit result changes blnTranCompleted.
									If curTmp > 0 Then
										If Not IsDBNull(RwTmp("SecurityDepAcno")) Then
											blnPosted = PostCommForSecurityDepAcno(lDayAgent.Code, pBranchCode, pWorkingDate, curTmp _
													, lDayAgent.SecurityDepAcno, pSpr)
											blnTranCompleted = blnPosted
										End If
									End If
									' TDS is computed from the rounded sum of the three columns.
									' Both vouchers are posted only for agents marked
									' TDSApplicable.
									If sglCommSecTDS > 0 And dblTDSAcno > 0 Then
										If lDayAgent.TDSApplicable = YesNoEnum.Yes Then
											curDrTotal = (curDrTotal * sglCommSecTDS) / 100
											curDrTotal = AmountRoundOff(curDrTotal, 1, False)
											PostTDSVouchers(lDayAgent.AccountCode, pBranchCode, pWorkingDate, curDrTotal, sglCommSecTDS, TransactionNatureEnum.AgentCredit, pSpr)
											PostTDSVouchers(dblTDSAcno, pBranchCode, pWorkingDate, curDrTotal, sglCommSecTDS, TransactionNatureEnum.CashCredit, pSpr)
										End If
									End If

								End If

								If blnPosted Then
									RaiseEvent MsgInfo(String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0427"), lDayAgent.AgentName))
									If strTemp = "" Then
										strTemp = lDayAgent.Code
									Else
										strTemp = strTemp & "," & lDayAgent.Code
									End If
								End If
							End If
						End If

						If lngCounterTemp <> IIf(lDTTmp.Rows.Count <> 0, 0, lDTTmp.Rows(0)("AgentCode")) Then
							If lDTTmp.Rows.Count = 0 Then
								lngCounterTemp = IIf(IsDBNull(RwTmp("AgentCode")), 0, RwTmp("AgentCode"))
							End If
						End If
					Next

				End If

			End If
			lDailyDepCtrl = Nothing
			lDayAgent = Nothing
			lObjCHgSubPat = Nothing

			Return blnTranCompleted
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GenerateCommissionVoucherKUCB", g_modName)
		End Try
	End Function
	''' <summary>
	''' Posts the total of the three amounts to pPartyAc, then a CashCredit voucher to pAgentAcno
	''' for each nonzero part. Only the first insert decides the result. For example, lien 0, comm1
	''' 40, comm2 15 and slab1 500 give a PL voucher of 55 and agent vouchers of 40 ("UpTo 500.00")
	''' and 15 ("Above 500.00").
	''' </summary>
	Private Function PostCommInDailyKUCB(ByVal pAgentCode As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pLienAmount As Decimal, ByVal pComm1Amt As Decimal, ByVal pComm2Amt As Decimal, ByVal pPartyAc As Double, ByVal pCrDr As TransactionNatureEnum, ByVal pOpr As Integer, ByVal pAgentAcno As Double, Optional ByVal IsForAgentEntry As Boolean = False, Optional ByVal pSlab1 As Decimal = 0) As Boolean
		Dim lblnPass As Boolean
		Try
			lblnPass = True
			If mDailyTrn Is Nothing Then mDailyTrn = New bDailyTransactions
			If mDayDepCtrl Is Nothing Then mDayDepCtrl = New bDailyDepositControl
			If mDayAgent Is Nothing Then mDayAgent = New bDailyAgent
			If mDayAgent.Code <> pAgentCode Then mDayAgent.GetRecord(pBranchCode, pAgentCode, GetRecordConditionEnum.All_Records, GetRecordReasonEnum.enmForAgentCom)
			With mDailyTrn
				If lblnPass Then
					.AcNo = pPartyAc
					.CrDr = pCrDr
					.TrnType = TransactionTypeEnum.InterBranch
					.TrnDate = pTrnDate
					.VoucherTakenFrom = ModuleTypesEnum.enmDaily
					.VoucherType = VoucherTypesEnum.JournalVoucherCredit

					' The first voucher carries the combined amount. The per-part vouchers follow
					' only if it is inserted.
					.Amount = pLienAmount + pComm1Amt + pComm2Amt
					If .CrDr = TransactionNatureEnum.CashCredit Then
						.Particulars = "Commission on Daily Deposit Received "
						.VoucherType = VoucherTypesEnum.DailyCommCredit
					ElseIf .CrDr = TransactionNatureEnum.AgentCredit Then
						.Particulars = "Commission on Daily Deposit to Agent : " & mDayAgent.AgentName
					End If

					.Authorised = 1
					.DenominationFlag = 1
					.BranchCode = pBranchCode
					.OperatorID = pOpr
					.Supervisor = pOpr
					.TrnProcessType = 5
					lblnPass = False
					If .IsValid Then
						If .InsertUpdateRecord(DataUpdateEnum.Insert) Then
							' CrDr was just set to CashCredit, so the "Received" text and the
							' DailyCommCredit type apply. The same holds for the two blocks below.
							If pLienAmount <> 0 Then
								.AcNo = pAgentAcno
								.CrDr = TransactionNatureEnum.CashCredit
								.TrnType = TransactionTypeEnum.InterBranch
								.TrnDate = pTrnDate
								.VoucherTakenFrom = ModuleTypesEnum.enmDaily
								.VoucherType = VoucherTypesEnum.JournalVoucherCredit
								.Amount = pLienAmount
								If .CrDr = TransactionNatureEnum.CashCredit Then
									.Particulars = "Commission on Daily Deposit Received For Lien a/cs"
									.VoucherType = VoucherTypesEnum.DailyCommCredit
								ElseIf .CrDr = TransactionNatureEnum.AgentCredit Then
									.Particulars = "Commission on Daily Deposit to Agent : " & mDayAgent.AgentName
								End If

								.Authorised = 1
								.DenominationFlag = 1
								.BranchCode = pBranchCode
								.OperatorID = pOpr
								.Supervisor = pOpr
								.TrnProcessType = 5
								If .IsValid Then
									.InsertUpdateRecord(DataUpdateEnum.Insert)
								End If
							End If
							If pComm1Amt <> 0 Then
								.AcNo = pAgentAcno
								.CrDr = TransactionNatureEnum.CashCredit
								.TrnType = TransactionTypeEnum.InterBranch
								.TrnDate = pTrnDate
								.VoucherTakenFrom = ModuleTypesEnum.enmDaily
								.VoucherType = VoucherTypesEnum.JournalVoucherCredit
								.Amount = pComm1Amt
								If .CrDr = TransactionNatureEnum.CashCredit Then
									' The formatted Slab1 value in the particulars marks the
									' boundary between the two installment commission parts.
									.Particulars = "Commission on Daily Deposit Received For Inst. Amount UpTo " & pSlab1.ToString("0.00")
									.VoucherType = VoucherTypesEnum.DailyCommCredit
								ElseIf .CrDr = TransactionNatureEnum.AgentCredit Then
									.Particulars = "Commission on Daily Deposit to Agent : " & mDayAgent.AgentName
								End If
								.Authorised = 1
								.DenominationFlag = 1
								.BranchCode = pBranchCode
								.OperatorID = pOpr
								.Supervisor = pOpr
								.TrnProcessType = 5
								If .IsValid Then
									.InsertUpdateRecord(DataUpdateEnum.Insert)
								End If
							End If
							If pComm2Amt <> 0 Then
								.AcNo = pAgentAcno
								.CrDr = TransactionNatureEnum.CashCredit
								.TrnType = TransactionTypeEnum.InterBranch
								.TrnDate = pTrnDate
								.VoucherTakenFrom = ModuleTypesEnum.enmDaily
								.VoucherType = VoucherTypesEnum.JournalVoucherCredit
								.Amount = pComm2Amt
								If .CrDr = TransactionNatureEnum.CashCredit Then
									.Particulars = "Commission on Daily Deposit Received For Inst. Amount Above " & pSlab1.ToString("0.00")
									.VoucherType = VoucherTypesEnum.DailyCommCredit
								ElseIf .CrDr = TransactionNatureEnum.AgentCredit Then
									.Particulars = "Commission on Daily Deposit to Agent : " & mDayAgent.AgentName
								End If
								.Authorised = 1
								.DenominationFlag = 1
								.BranchCode = pBranchCode
								.OperatorID = pOpr
								.Supervisor = pOpr
								.TrnProcessType = 5
								If .IsValid Then
									.InsertUpdateRecord(DataUpdateEnum.Insert)
								End If
							End If
							mvarCurAgentTotal = mvarCurAgentTotal + pLienAmount + pComm1Amt + pComm2Amt
							lblnPass = True
						End If
					End If
				End If
			End With
			Return lblnPass
		Catch ex As Exception
			Throw LANVOVEXError(ex, "PostCommInDailyKUCB", g_modName)
		End Try
	End Function


End Class
