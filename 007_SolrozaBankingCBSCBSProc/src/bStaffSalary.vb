' Holds one staff salary record in properties, loads and saves it through a dStaffSalary data
' object, and checks whether a salary posting can be made under bank, branch and account rules.
' Reads go from GetRecord or GetRecordByAuto into rsMain and then through FillProperties. Writes
' go from InsertUpdateRecord through FillRs into a row of rsMain, then to
' dStaffSalary.InsertUpdateRecord, then back through FillProperties, so these four methods share
' rsMain and dr. The other public methods create a fresh dStaffSalary for each call and pass their
' arguments straight through. Each wraps any exception with LANVOVEXError. With Option Strict Off,
' the Object results of IIf and DataRow lookups are converted implicitly to typed properties and
' compared late-bound against enum values.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bStaffSalary
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError in every Catch block, together with the method name, so
    ''' that errors raised here are tagged with this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bStaffSalary"
    ''' <summary>
    ''' Holds validation messages, each ended by "|". IsValidSalary empties it at its start and
    ''' CheckInterBrAcExists appends to it, so after a validation it describes only that call.
    ''' </summary>
    Public ErrorStr As String
    Private mvarAcNo As String
    Private mvarName As String
    Private mvarSalary As Decimal
    Private mvarTrnDate As Date
    ''' <summary>
    ''' Backing flag for IsNewAcc. FillRs reads it to decide whether AcNo is saved as given or
    ''' passed through GetNewAcNo first.
    ''' </summary>
    Private mvarIsNew As Boolean
    ''' <summary>
    ''' Stored as String while the FileName property is typed Object, so under Option Strict Off any
    ''' value assigned is converted to a string on the way in.
    ''' </summary>
    Private mvarFileName As String
    Private mvarFileType As Short
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarStatus As Short
    Private mvarBranchCode As Short
    Private mvarDebitAcno As Double
    ''' <summary>
    ''' Filled from the Auto column by FillProperties. FillRs does not write it back into the row.
    ''' </summary>
    Private mvarAuto As Long
    Private mvarTDBatchNumber As Integer
    Private mvarChequeNumber As Integer
    Private mvarChequeDate As Date
    Private mvarModuleType As Integer
    Private mvarReturnReason As Integer
    Private mvarReturnChgPattern As String
    Private mvarRecurnCharges As Decimal

    ''' <summary>
    ''' True makes FillRs save AcNo unchanged. False, the default, makes it save the result of
    ''' GetNewAcNo(AcNo) instead.
    ''' </summary>
    Public Property IsNewAcc As Boolean
        Set(ByVal newValue As Boolean)
            mvarIsNew = newValue
        End Set
        Get
            IsNewAcc = mvarIsNew
        End Get
    End Property

    Public Property AcNo As String
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As String)
            mvarAcNo = value
        End Set
    End Property

    Public Property Name As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    Public Property Salary As Decimal
        Get
            Salary = mvarSalary
        End Get
        Set(ByVal value As Decimal)
            mvarSalary = value
        End Set
    End Property

    Public Property TrnDate As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Date)
            mvarTrnDate = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Object but backed by a String field. SaveBulkSalaryData passes this value on
    ''' together with the other header properties.
    ''' </summary>
    Public Property FileName As Object
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal value As Object)
            mvarFileName = value
        End Set
    End Property

    Public Property FileType As Short
        Get
            FileType = mvarFileType
        End Get
        Set(ByVal value As Short)
            mvarFileType = value
        End Set
    End Property

    ''' <summary>
    ''' Spelled Oprator, but FillProperties and FillRs map it to the Operator column, and
    ''' SaveBulkSalaryData sends it as the operator.
    ''' </summary>
    Public Property Oprator As Integer
        Get
            Oprator = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property Authorised As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    Public Property Status As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property BranchCode As Short
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Short)
            mvarBranchCode = value
        End Set
    End Property

    ''' <summary>
    ''' Held as a Double. FillRs writes 0 for it rather than DBNull when it is zero.
    ''' </summary>
    Public Property DebitAcno As Double
        Get
            DebitAcno = mvarDebitAcno
        End Get
        Set(ByVal value As Double)
            mvarDebitAcno = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the Auto column and is the key that GetRecordByAuto looks records up by.
    ''' </summary>
    Public Property Auto_Renamed() As Long
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Long)
            mvarAuto = value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            Return mvarTDBatchNumber
        End Get
        Set(ByVal value As Integer)
            mvarTDBatchNumber = value
        End Set
    End Property

    Public Property ChequeNumber() As Integer
        Get
            Return mvarChequeNumber
        End Get
        Set(ByVal value As Integer)
            mvarChequeNumber = value
        End Set
    End Property

    Public Property ChequeDate() As Date
        Get
            Return mvarChequeDate
        End Get
        Set(ByVal value As Date)
            mvarChequeDate = value
        End Set
    End Property

    Public Property ModuleType() As Integer
        Get
            Return mvarModuleType
        End Get
        Set(ByVal value As Integer)
            mvarModuleType = value
        End Set
    End Property

    Public Property ReturnReason() As Integer
        Get
            Return mvarReturnReason
        End Get
        Set(ByVal value As Integer)
            mvarReturnReason = value
        End Set
    End Property

    Public Property ReturnChgPattern() As String
        Get
            Return mvarReturnChgPattern
        End Get
        Set(ByVal value As String)
            mvarReturnChgPattern = value
        End Set
    End Property

    Public Property RecurnCharges() As Decimal
        Get
            Return mvarRecurnCharges
        End Get
        Set(ByVal value As Decimal)
            mvarRecurnCharges = value
        End Set
    End Property

    ''' <summary>
    ''' Table loaded by GetRecord or GetRecordByAuto and reused by InsertUpdateRecord. dr is the row
    ''' that FillProperties reads and FillRs writes, and both methods point it at row 0.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. DBNull becomes "" for text columns and 0 for
    ''' numbers, and dates go through GetDateFromDB. rsMain must hold at least one row, because
    ''' Rows(0) on an empty table throws, and that error is rethrown through LANVOVEXError. IIf
    ''' evaluates both arms, which does no harm here because each arm only reads the same cell.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)

            AcNo = IIf(IsDBNull(dr("AccountNo")), "", dr("AccountNo"))
            Name = IIf(IsDBNull(dr("Name")), "", dr("Name"))
            Salary = IIf(IsDBNull(dr("Salary")), 0, dr("Salary"))
            TrnDate = GetDateFromDB(dr("TrnDate"))
            FileName = IIf(IsDBNull(dr("FileName")), "", dr("FileName"))
            ' Each assignment relies on Option Strict Off to narrow the Object that IIf returns to
            ' the property's type. For example, a FileType cell holding Int32 2 becomes Short 2.
            FileType = IIf(IsDBNull(dr("FileType")), 0, dr("FileType"))
            Oprator = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))
            Supervisor = IIf(IsDBNull(dr("Supervisor")), 0, dr("Supervisor"))
            Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            DebitAcno = IIf(IsDBNull(dr("DebitAcno")), 0, dr("DebitAcno"))
            Auto_Renamed = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
            TDBatchNumber = IIf(IsDBNull(dr("TDBatchNumber")), 0, dr("TDBatchNumber"))
            ChequeNumber = IIf(IsDBNull(dr("ChequeNumber")), 0, dr("ChequeNumber"))
            ChequeDate = GetDateFromDB(dr("ChequeDate"))
            ModuleType = IIf(IsDBNull(dr("ModuleType")), 0, dr("ModuleType"))
            ReturnReason = IIf(IsDBNull(dr("ReturnReason")), 0, dr("ReturnReason"))
            ReturnChgPattern = IIf(IsDBNull(dr("ReturnChgPattern")), "", dr("ReturnChgPattern"))
            RecurnCharges = IIf(IsDBNull(dr("RecurnCharges")), 0, dr("RecurnCharges"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain. Empty strings and zeros map to DBNull for most
    ''' columns, so a null that FillProperties read back as 0 or "" is saved as null again.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim mNewAcNo As String
            ' GetNewAcNo goes to the data layer through dStaffSalary, so FillRs makes a data call
            ' whenever IsNewAcc is False.
            If IsNewAcc = False Then
                mNewAcNo = GetNewAcNo(AcNo)
            Else
                mNewAcNo = AcNo
            End If
            dr = rsMain.Rows(0)

            ' Worked values: with IsNewAcc True and AcNo "", AccountNo becomes DBNull. Salary 0 is
            ' stored as DBNull, while Salary 1500.00 is stored as 1500.00.
            dr("AccountNo") = IIf(mNewAcNo = "", DBNull.Value, mNewAcNo)
            dr("Name") = IIf(Name = "", DBNull.Value, Name) 'CustomerName
            dr("Salary") = IIf(Salary = 0, DBNull.Value, Salary)
            dr("TrnDate") = GetDateForDB(TrnDate)
            ' FileName is copied with no mapping from empty to null, so "" is stored as an empty
            ' string.
            dr("FileName") = FileName
            dr("FileType") = IIf(FileType = 0, DBNull.Value, FileType)
            dr("Operator") = IIf(Oprator = 0, DBNull.Value, Oprator)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = IIf(IsNothing(Authorised) Or IsDBNull(Authorised), 0, Authorised)
            ' Status, BranchCode and DebitAcno give the same value on both IIf arms, so zero is
            ' stored as 0 rather than DBNull, unlike the neighbouring columns.
            dr("Status") = IIf(Status = 0, 0, Status)
            dr("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
            dr("DebitAcno") = IIf(DebitAcno = 0.0, 0, DebitAcno)
            dr("TDBatchNumber") = IIf(TDBatchNumber = 0, DBNull.Value, TDBatchNumber)
            dr("ChequeNumber") = IIf(ChequeNumber = 0, DBNull.Value, ChequeNumber)
            dr("ChequeDate") = GetDateForDB(ChequeDate)
            dr("ModuleType") = IIf(ModuleType = 0, DBNull.Value, ModuleType)
            dr("ReturnReason") = IIf(ReturnReason = 0, DBNull.Value, ReturnReason)
            ' String.Concat with "" turns a Nothing pattern into "", so Trim cannot fail. A
            ' pattern of only spaces such as "   " is saved as DBNull, while "A B" is saved as
            ' given, untrimmed.
            dr("ReturnChgPattern") = IIf(String.Concat(ReturnChgPattern, "").Trim = "", DBNull.Value, ReturnChgPattern)
            dr("RecurnCharges") = IIf(RecurnCharges = 0, DBNull.Value, RecurnCharges)
        Catch e As Exception
            Throw LANVOVEXError(e, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with whatever dStaffSalary.GetRecord returns for this account, date and file
    ''' type. It fills the properties only when that table has rows. Rows.Count is used as a
    ''' Boolean, so any nonzero count counts as True. With no rows the function returns its default
    ''' False and the properties keep their earlier values, but rsMain is still the new, empty
    ''' table.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Long, ByVal pTrnDate As Date, ByVal pFileType As Short) As Boolean
        Try
            With Me
                rsMain = New dStaffSalary().GetRecord(pAcno, pTrnDate, pFileType)

                If rsMain.Rows.Count Then
                    FillProperties()
                    GetRecord = True
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetRecord, keyed by the Auto value that FillProperties stores in
    ''' Auto_Renamed.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAuto As Long) As Boolean
        Try
            With Me
                rsMain = New dStaffSalary().GetRecordByAuto(pAuto)

                If rsMain.Rows.Count Then
                    FillProperties()
                    GetRecordByAuto = True
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties in this order: make sure rsMain exists, pick or add a row, let
    ''' FillRs copy the properties in, hand the whole table to dStaffSalary.InsertUpdateRecord, then
    ''' reload the properties through FillProperties. Update mode expects an earlier GetRecord or
    ''' GetRecordByAuto, so that row 0 is the record being edited.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objInsRS As New dStaffSalary
            ' For inserts, and whenever nothing is loaded yet, GetRecord(0, Today, 0) is called
            ' only to give rsMain a table from dStaffSalary. Its Boolean result is ignored.
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then GetRecord(0, Today, 0)

            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow takes the table's columns. The row is added before FillRs runs, so it is
                ' part of rsMain when the table is sent to the data layer.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            FillRs()
            Dim rtn As Boolean = objInsRS.InsertUpdateRecord(rsMain)
            ' Refreshes the properties from row 0 after the save, so they then follow the table
            ' rather than what the caller set. The value returned is still the data layer's
            ' result.
            FillProperties()
            objInsRS = Nothing

            InsertUpdateRecord = rtn

        Catch e As Exception
            Throw LANVOVEXError(e, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Forwards the file name and returns whatever Boolean dStaffSalary.CheckFileStatus gives for
    ''' it.
    ''' </summary>
    Public Function CheckFileStatus(pFileName As String) As Boolean
        Try
            Return New dStaffSalary().CheckFileStatus(pFileName)
        Catch e As Exception
            Throw LANVOVEXError(e, "CheckFileStatus", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' FillRs also calls this when IsNewAcc is False. It returns the data layer's result for the
    ''' given account number string.
    ''' </summary>
    Public Function GetNewAcNo(ByVal pAcno As String) As String
        Try
            Return New dStaffSalary().GetNewAcNo(pAcno)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewAcNo", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Optional dates that are left out arrive as Nothing, which for a VB Date is its default value
    ''' of 1 January of year 1, and they are passed on unchanged. This wrapper applies no filtering
    ''' of its own.
    ''' </summary>
    Public Function GetRSUnAutho(ByVal pFileType As Short, ByVal pSpr As Short, Optional ByVal pBranchCode As Short = 0, Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing) As DataTable
        Dim objStaff As New dStaffSalary
        objStaff = New dStaffSalary

        Try
            GetRSUnAutho = objStaff.GetRSUnAutho(pFileType, pSpr, pBranchCode, pStDate, pEndDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAutho", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Takes the same filter arguments as GetRSUnAutho and forwards them unchanged, returning the
    ''' data layer's Boolean.
    ''' </summary>
    Public Function UpdateUnAutho(ByVal pFileType As Short, ByVal pSpr As Short, Optional ByVal pBranchCode As Short = 0, Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing) As Boolean
        Dim objStaff As New dStaffSalary
        objStaff = New dStaffSalary

        Try
            UpdateUnAutho = objStaff.UpdateUnAutho(pFileType, pSpr, pBranchCode, pStDate, pEndDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAutho", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Each wrapper from here on clears its local dStaffSalary reference in Finally, which runs
    ''' whether or not the data call threw.
    ''' </summary>
    Public Function RejectRecords(ByVal pFileType As Short, ByVal pSpr As Short, Optional ByVal pBranchCode As Short = 0, Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing) As Boolean
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary()
            RejectRecords = objStaff.RejectRecords(pFileType, pSpr, pBranchCode, pStDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecords", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes Integer filters, where GetRSUnAutho takes Short, and passes them on as given.
    ''' </summary>
    Public Function GetUnAuthoFileNames(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0) As DataTable
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            GetUnAuthoFileNames = objStaff.GetUnAuthoFileNames(pFileType, pSpr, pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoFileNames", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A pFileName that is left out arrives as "" and is forwarded that way, alongside the same
    ''' file-type, pSpr and branch filters.
    ''' </summary>
    Public Function GetRSUnAuthoByFileName(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pFileName As String = "") As DataTable
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            GetRSUnAuthoByFileName = objStaff.GetRSUnAuthoByFileName(pFileType, pSpr, pBranchCode, pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAuthoByFileName", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
    Public Function UpdateUnAuthoByFileName(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pFileName As String = "") As Boolean
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            UpdateUnAuthoByFileName = objStaff.UpdateUnAuthoByFileName(pFileType, pSpr, pBranchCode, pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUnAuthoByFileName", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
    Public Function RejectRecordsByFileName(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pFileName As String = "") As Boolean
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            RejectRecordsByFileName = objStaff.RejectRecordsByFileName(pFileType, pSpr, pBranchCode, pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecordsByFileName", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
    ''' <summary>
    ''' dt is passed ByRef down to the data layer, so that call can fill or replace the caller's
    ''' table variable. The Boolean result also comes from there.
    ''' </summary>
    Public Function GetInvalidAccounts(ByRef dt As DataTable, ByVal pCurrency As String) As Boolean
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            GetInvalidAccounts = objStaff.GetInvalidAccounts(dt, pCurrency)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidAccounts", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Apart from dt, every value sent comes from this object's properties (BranchCode, Oprator,
    ''' TrnDate, FileType, DebitAcno and FileName). Callers must set them before calling, because
    ''' nothing here checks them.
    ''' </summary>
    Public Function SaveBulkSalaryData(ByRef dt As DataTable) As Boolean
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            SaveBulkSalaryData = objStaff.SaveBulkSalaryData(dt, BranchCode, Oprator, TrnDate, FileType, DebitAcno, FileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveBulkSalaryData", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same filters as GetRSUnAuthoByFileName, returning the data layer's table unchanged.
    ''' </summary>
    Public Function GetInvalidAccountsForAutho(ByVal pFileType As Integer, ByVal pSpr As Integer, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pFileName As String = "") As DataTable
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            GetInvalidAccountsForAutho = objStaff.GetInvalidAccountsForAutho(pFileType, pSpr, pBranchCode, pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInvalidAccountsForAutho", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the posting described by objDaily can be made, in this order: the transaction
    ''' itself, then bank and branch state, then the account row from GetAccountDetails. Most
    ''' failures append their message to ErrorStr and return False at once. The method also writes
    ''' into objDaily: it sets DispAcCurrency, sometimes VoucherType, and possibly CurrencyCode.
    ''' </summary>
    Public Function IsValidSalary(ByRef objDaily As bDailyTransactions, ByRef blnStopProcess As Boolean, ByVal pPasingLevel As Integer) As Boolean
        Dim dt As DataTable = Nothing
        Dim bPara As bBankParameters
        Dim exist As Boolean
        Dim bBranch As bBranchMaster
        Dim objSign As bCustomerSignatures
        Dim dStaff As dStaffSalary

        Try
            ' Reset so that the message list describes only this call.
            ErrorStr = ""
            ' The account and amount checks do not touch blnStopProcess. Only the bank-level and
            ' branch-level checks below set it to True, which lets the caller tell a problem with
            ' this posting apart from one raised by bank or branch state.
            If objDaily.AcNo <= 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0004") & "|"
                Return False
            End If

            ' Amounts under 0.01 fail, so 0, negative amounts and values such as 0.005 are all
            ' rejected, while 0.01 passes.
            If CDbl(objDaily.Amount) < 0.01 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0005") & "|"
                Return False
            End If

            ' Bank parameters are read fresh on every call. SystemLock = 1 refuses the posting and
            ' sets blnStopProcess.
            bPara = New bBankParameters
            bPara.GetRecord()

            If bPara.SystemLock = 1 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0013") & "|"
                blnStopProcess = True
                Return False
            End If

            bPara = Nothing

            bBranch = New bBranchMaster
            With bBranch
                ' The branch checked is the one on the transaction, not the account's. Its record
                ' stays in bBranch because BranchGrade is read again in the inter-branch checks
                ' further down.
                exist = .GetRecord(objDaily.BranchCode)

                If exist = False Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0014") & "|"
                    blnStopProcess = True
                    Return False
                End If

                If .SystemLock Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0015") & "|"
                    blnStopProcess = True
                    Return False
                End If

                If .MaintainanceMode Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0016") & "|"
                    blnStopProcess = True
                    Return False
                End If


                ' The transaction date must equal the branch's current WorkingDate exactly,
                ' compared as Dates.
                If CDate(.WorkingDate) <> objDaily.TrnDate Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0017") & "|"
                    blnStopProcess = True
                    Return False
                End If

                ' And binds tighter than Or, so this reads: (account branch differs from the
                ' posting branch and AllowPostingAtHO is No) or (the two match and
                ' AllowPostingAtBranch is No). These operators do not short-circuit, so
                ' gBranchCode runs twice. Example: an account branch of 5 and a posting branch of
                ' 3 with AllowPostingAtHO = No is rejected.
                If (objDaily.BranchCode <> gBranchCode(objDaily.AcNo)) And .AllowPostingAtHO = PostingStatusEnum.No Or _
                (objDaily.BranchCode = gBranchCode(objDaily.AcNo)) And .AllowPostingAtBranch = PostingStatusEnum.No Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0018") & "|"
                    blnStopProcess = True
                    Return False
                End If

                ' A head office that allows posting but reports no WAN connection adds two
                ' messages before stopping.
                If .HODesignatedStatus = BranchStatusEnum.HeadOffice And .AllowPostingAtHO = PostingStatusEnum.Yes And .WANConnected = WanConnectionEnum.WANNotConnected Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0019") & "|"
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0020") & "|"
                    blnStopProcess = True
                    Return False
                End If

            End With

            dStaff = New dStaffSalary
            ' From here on, every check uses row 0 of the account details. No row means the
            ' account was not found, and the check fails without setting blnStopProcess.
            dt = dStaff.GetAccountDetails(objDaily.AcNo)
            If dt.Rows.Count = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0021") & "|"
                Return False
            Else
                ' Concatenating "" turns a DBNull currency into an empty string instead of raising
                ' a conversion error.
                objDaily.DispAcCurrency = dt.Rows(0)("CurrencyCode") & ""

                ' The voucher type is set from the account. Pukla accounts get a Pukla voucher
                ' unless TrnType is 15. Scheme accounts whose SchemeNature is "R", in either case,
                ' get a recurring-deposit voucher. Other accounts keep the voucher type the caller
                ' set.
                If dt.Rows(0)("BaseType") = BaseTypeEnum.PuklaAccounts And Not (objDaily.TrnType = 15) Then
                    objDaily.VoucherType = VoucherTypesEnum.PuklaVoucher
                ElseIf dt.Rows(0)("BaseType") = BaseTypeEnum.SchemeAccounts Then
                    If UCase(dt.Rows(0)("SchemeNature")) = "R" Then
                        objDaily.VoucherType = VoucherTypesEnum.RecurringDeposit
                    End If
                End If

                ' A null Status skips these checks. For TrnType 15 only a closed account is
                ' refused. Otherwise, non-operative accounts are refused too, and stop-payment
                ' accounts are refused only for withdrawal-by-transfer or clearing-debit natures.
                If Not dt.Rows(0).IsNull("Status") Then

                    If objDaily.TrnType = 15 Then
                        Select Case dt.Rows(0)("Status")
                            Case AccountStatusEnum.AccountClosed
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                                Return False
                        End Select
                    Else
                        Select Case dt.Rows(0)("Status")
                            Case AccountStatusEnum.AccountClosed
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0022") & "|"
                                Return False
                            Case AccountStatusEnum.NonOperative
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0023") & "|"
                                Return False
                            Case AccountStatusEnum.StopPayment
                                If objDaily.CrDr = TransactionNatureEnum.WithdrawalByTransfer Or objDaily.CrDr = TransactionNatureEnum.ClearingDebit Then
                                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0024") & "|"
                                    Return False
                                End If
                        End Select
                    End If
                End If

                ' Comparisons with CashWithdrawal rely on the numeric order of
                ' TransactionNatureEnum, so every nature valued at or above it is treated alike
                ' here and further down. For such natures, a non-customer or Pukla account with
                ' CallBackStatus 1 is refused, while a null CallBackStatus passes.
                If dt.Rows(0)("BaseType") = BaseTypeEnum.NonCustomerAccounts Or dt.Rows(0)("BaseType") = BaseTypeEnum.PuklaAccounts Then
                    If objDaily.CrDr >= TransactionNatureEnum.CashWithdrawal Then
                        If Not dt.Rows(0).IsNull("CallBackStatus") Then
                            If dt.Rows(0)("CallBackStatus") = 1 Then
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0025") & "|"
                                Return False
                            End If
                        End If
                    End If
                End If

                ' A null Authorised column passes. Any non-null value other than UnAuthorised is
                ' refused.
                If Not (dt.Rows(0).IsNull("Authorised")) Then
                    If dt.Rows(0)("Authorised") <> AuthorisedEnum.UnAuthorised Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0028") & "|"
                        Return False
                    End If
                End If

                ' Cash-book accounts skip this block. For all other accounts, a null
                ' AllowAccessFromOtherBranch counts as No, and then only postings from the
                ' account's own branch pass.
                If dt.Rows(0)("BaseType") <> BaseTypeEnum.CashBook Then

                    If dt.Rows(0).IsNull("AllowAccessFromOtherBranch") OrElse _
                    dt.Rows(0)("AllowAccessFromOtherBranch") = AccessFromOtherBranchEnum.No Then
                        If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0026") & "|"
                            Return False
                        End If
                    End If

                    ' Null and 0 are both treated as not processed and produce the same message.
                    ' CustomerNumber below follows the same null-or-zero rule.
                    If dt.Rows(0).IsNull("ProcessOver") Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                        Return False
                    Else
                        If dt.Rows(0)("ProcessOver") = 0 Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0029") & "|"
                            Return False
                        End If
                    End If

                    If dt.Rows(0).IsNull("CustomerNumber") Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0339") & "|"
                        Return False
                    Else
                        If dt.Rows(0)("CustomerNumber") = 0 Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0339") & "|"
                            Return False
                        End If
                    End If

                    ' The Death, NPA and insolvency flags are checked only when AuthorityToOperate
                    ' equals 9, and the NPA and insolvency flags only for natures at or above
                    ' CashWithdrawal. For each flag, null passes and only 1 refuses.
                    If Not dt.Rows(0).IsNull("AuthorityToOperate") Then
                        If dt.Rows(0)("AuthorityToOperate") = 9 Then
                            If Not dt.Rows(0).IsNull("Death") Then
                                If dt.Rows(0)("Death") = 1 Then
                                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0341") & "|"
                                    Return False
                                End If
                            End If

                            If objDaily.CrDr >= TransactionNatureEnum.CashWithdrawal Then
                                If Not dt.Rows(0).IsNull("IsNPA") Then
                                    If dt.Rows(0)("IsNPA") = 1 Then
                                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0342") & "|"
                                        Return False
                                    End If
                                End If

                                If Not dt.Rows(0).IsNull("InSolvent") Then
                                    If dt.Rows(0)("InSolvent") = 1 Then
                                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0343") & "|"
                                        Return False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Check validity of the account for the specific branch
                If dt.Rows(0)("BaseType") = BaseTypeEnum.CashBook Then
                    ' Cash-book accounts are instead checked per branch through
                    ' dGLPL.IsAccessAllowByBranch, with the account number converted to Long for
                    ' that call.
                    Dim objGLPL As New dGLPL
                    If objGLPL.IsAccessAllowByBranch(CLng(objDaily.AcNo), objDaily.BranchCode) = False Then
                        ErrorStr = ErrorStr + "Access of Branch " & BranchCode & " Not Allowed For The Specified A/c" & "|"
                        Return False
                    End If
                End If

                ' Inter branch posting check
                If dt.Rows(0)("BaseType") <> BaseTypeEnum.CashBook Then
                    ' Non-cash-book accounts posted from another branch need IBEntryAllowedForUser
                    ' to approve the user's passing level for this branch grade. Cash-book
                    ' accounts are checked only when OperatedByBranchCode is a branch other than 0
                    ' and other than the posting branch. In that case InterBranchAllowed must be
                    ' non-null and nonzero, and the same user check must pass.
                    If gBranchCode(objDaily.AcNo) <> objDaily.BranchCode Then
                        ' objDaily.CurrencyCode is passed to a ByRef parameter, so if it was blank
                        ' it comes back holding the currency that IBEntryAllowedForUser looked up.
                        If IBEntryAllowedForUser(objDaily.CurrencyCode, objDaily.BranchCode, objDaily.OperatorID, pPasingLevel, CInt(bBranch.BranchGrade), objDaily.AcNo) = False Then
                            ErrorStr = ErrorStr + "Inter Branch Transactions Not Allowed For Login User|"
                            Return False
                        End If
                    End If
                ElseIf Not dt.Rows(0).IsNull("OperatedByBranchCode") Then
                    If dt.Rows(0)("OperatedByBranchCode") = 0 Then
                        'Nothing
                    ElseIf dt.Rows(0)("OperatedByBranchCode") = objDaily.BranchCode Then
                        'Nothing
                    Else
                        If dt.Rows(0).IsNull("InterBranchAllowed") OrElse dt.Rows(0)("InterBranchAllowed") = 0 Then
                            ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0463") & "|"
                            Return False
                        End If
                        If IBEntryAllowedForUser(objDaily.CurrencyCode, objDaily.BranchCode, objDaily.OperatorID, pPasingLevel, CInt(bBranch.BranchGrade), objDaily.AcNo) = False Then
                            ErrorStr = ErrorStr + "Inter Branch Transactions Not Allowed For Login User|"
                            Return False
                        End If
                    End If
                End If

                ' Base-type rules: Mis and investment accounts are refused outright. Cash-book
                ' accounts are limited by AccountNature and voucher type. Scheme accounts must
                ' have SchemeNature "R" when it is set. Pukla accounts with a Pukla voucher need a
                ' nonzero Principle. Deposit-loan accounts with SchemeNature "P" are refused.
                Select Case dt.Rows(0)("BaseType")
                    Case BaseTypeEnum.Mis
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0033") & "|"
                        Return False
                    Case BaseTypeEnum.CashBook
                        If Not (dt.Rows(0).IsNull("AccountNature")) Then
                            If dt.Rows(0)("AccountNature") <> CashbookAccountNatureEnum.Undefined Then
                                ' With a journal voucher, only the cash-clearing and
                                ' transfer-clearing natures are accepted. With an IB credit
                                ' voucher, the nature must lie from IBCrRetailHD to
                                ' IBDrTillAccount inclusive, and objDaily.IsValid must pass, with
                                ' its ErrorStr replacing this one on failure. Other voucher types
                                ' pass without a nature check.
                                If objDaily.VoucherType = VoucherTypesEnum.JournalVoucher Then
                                    If dt.Rows(0)("AccountNature") <> GLPLAccountNatureEnum.CashClearingAccount And dt.Rows(0)("AccountNature") <> GLPLAccountNatureEnum.TransferClearingAccount Then
                                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0046") & "|"
                                        Return False
                                    End If
                                ElseIf objDaily.VoucherType = VoucherTypesEnum.IBCreditVoucher Then
                                    If dt.Rows(0)("AccountNature") >= CashbookAccountNatureEnum.IBCrRetailHD And dt.Rows(0)("AccountNature") <= CashbookAccountNatureEnum.IBDrTillAccount Then
                                        If objDaily.IsValid = True Then
                                        Else
                                            ErrorStr = objDaily.ErrorStr
                                            Return False
                                        End If
                                    Else
                                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0046") & "|"
                                        Return False
                                    End If
                                End If
                            ElseIf Not (dt.Rows(0).IsNull(("AccountNature"))) AndAlso dt.Rows(0)("AccountNature") = 0 AndAlso GetBankNature() = BankNatureEnum.OBTERO_Bank_Ltd Then
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0046") & "|"
                                Return False
                            End If
                        End If
                    Case BaseTypeEnum.SchemeAccounts
                        If Not dt.Rows(0).IsNull("SchemeNature") Then
                            If UCase(dt.Rows(0)("SchemeNature")) <> "R" Then
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0046") & "|"
                                Return False
                            End If
                        End If
                    Case BaseTypeEnum.InvestmentAccounts
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0046") & "|"
                        Return False
                    Case BaseTypeEnum.DepositLoan, BaseTypeEnum.CustomerAccounts, BaseTypeEnum.NonCustomerAccounts, _
                            BaseTypeEnum.PuklaAccounts
                        If dt.Rows(0)("BaseType") = BaseTypeEnum.PuklaAccounts Then
                            If objDaily.VoucherType = VoucherTypesEnum.PuklaVoucher Then
                                If dt.Rows(0)("Principle") <> 0 Then

                                Else
                                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0050") & "|"
                                    Return False
                                End If
                            Else
                                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0051") & "|"
                            End If
                        End If
                        If dt.Rows(0)("BaseType") = BaseTypeEnum.DepositLoan Then
                            If Not dt.Rows(0).IsNull("SchemeNature") Then
                                If UCase(dt.Rows(0)("SchemeNature")) <> "P" Then

                                Else
                                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0052") & "|"
                                    Return False
                                End If
                            End If
                        End If
                End Select
                ' Balance checks apply to natures at or above CashWithdrawal on the four
                ' customer-type base types. TrnType 15 uses IsValidForBalanceShortCharges, and
                ' other types use IsValidForBalanceShort. On failure, objDaily's ErrorStr is
                ' copied in, or its WarningMessages when that ErrorStr is Nothing or empty.
                If objDaily.CrDr >= TransactionNatureEnum.CashWithdrawal And _
                (dt.Rows(0)("BaseType") = BaseTypeEnum.DepositLoan _
                Or dt.Rows(0)("BaseType") = BaseTypeEnum.CustomerAccounts _
                Or dt.Rows(0)("BaseType") = BaseTypeEnum.NonCustomerAccounts _
                Or dt.Rows(0)("BaseType") = BaseTypeEnum.PuklaAccounts) Then
                    If objDaily.TrnType = 15 Then
                        If objDaily.IsValidForBalanceShortCharges = False Then
                            If objDaily.ErrorStr Is Nothing OrElse objDaily.ErrorStr = "" Then
                                ErrorStr += objDaily.WarningMessages & "|"
                            Else
                                ErrorStr += objDaily.ErrorStr & "|"
                            End If
                            Return False
                        End If
                    Else
                        If objDaily.IsValidForBalanceShort() = False Then
                            If objDaily.ErrorStr Is Nothing OrElse objDaily.ErrorStr = "" Then
                                ErrorStr += objDaily.WarningMessages & "|"
                            Else
                                ErrorStr += objDaily.ErrorStr & "|"
                            End If
                            Return False
                        End If
                    End If
                    ' Cheque numbers are validated only when positive, so 0 skips
                    ' ValidateChequeNumber. Its failure text is taken from objDaily in the same
                    ' way as for the balance checks.
                    If objDaily.ChequeNumber > 0 Then
                        If objDaily.ValidateChequeNumber() = False Then
                            If objDaily.ErrorStr Is Nothing OrElse objDaily.ErrorStr = "" Then
                                ErrorStr += objDaily.WarningMessages & "|"
                            Else
                                ErrorStr += objDaily.ErrorStr & "|"
                            End If
                            Return False
                        End If
                    End If
                End If
                ' Cross-branch non-cash-book postings also need head-office accounts linking the
                ' two branches in this currency. CheckInterBrAcExists writes its own message into
                ' ErrorStr, so nothing is appended here.
                If (dt.Rows(0)("BaseType") <> BaseTypeEnum.CashBook) AndAlso (gBranchCode(objDaily.AcNo) <> objDaily.BranchCode) Then
                    If (Not CheckInterBrAcExists(objDaily.CurrencyCode, objDaily.BranchCode, CInt(gBranchCode(objDaily.AcNo)))) Then
                        Return False
                    End If
                End If
                ' A last voucher-type match, for credit natures only: a Pukla voucher must post to
                ' a Pukla account, and IB withdrawal vouchers may not post to one.
                Select Case objDaily.CrDr
                    Case TransactionNatureEnum.CashDeposit, TransactionNatureEnum.DepositByTransfer, TransactionNatureEnum.ClearingCredit
                        Select Case objDaily.VoucherType
                            Case VoucherTypesEnum.PuklaVoucher
                                If dt.Rows(0)("BaseType") <> BaseTypeEnum.PuklaAccounts Then
                                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0127") & "|"
                                    Return False
                                End If
                            Case VoucherTypesEnum.IBCreditWithdrawalVoucher, VoucherTypesEnum.IBDebitWithdrawalVoucher
                                If dt.Rows(0)("BaseType") = BaseTypeEnum.PuklaAccounts Then
                                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.TransResource, "Trn0102") & "|"
                                    Return False
                                End If
                        End Select
                End Select
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidSalary", gModuleName)
        Finally
            ' Runs on every exit, including the early Returns. The account table is cleared and
            ' disposed, and the references are released. Objects not yet created on an early path
            ' are still Nothing at this point.
            bPara = Nothing
            bBranch = Nothing
            dStaff = Nothing
            objSign = Nothing
            If Not dt Is Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Looks up the passing-level record for the given level, branch grade and currency, and allows
    ''' the inter-branch entry unless IBEntryAllowed is No. When GetRecord finds no record, neither
    ''' Return runs, so the function yields its default False.
    ''' </summary>
    Private Function IBEntryAllowedForUser(ByRef pCurrencyCode As String, ByVal pBranchCode As Integer, ByVal pOpr As Integer, ByVal pPasingLevel As Integer, ByVal pBranchGrade As Integer, ByVal pAcNo As Double) As Boolean
        Dim bPasingLevel As bPassingLevel
        Try
            bPasingLevel = New bPassingLevel
            ' A currency that is Nothing, empty or only spaces is replaced by gAcCurrency for the
            ' account. Because the parameter is ByRef, the caller sees the replacement.
            If pCurrencyCode Is Nothing OrElse String.IsNullOrEmpty(pCurrencyCode) OrElse pCurrencyCode.Trim = "" Then pCurrencyCode = gAcCurrency(pAcNo)

            If bPasingLevel.GetRecord(pPasingLevel, pBranchGrade, pCurrencyCode) Then
                If bPasingLevel.IBEntryAllowed = IBAllowedEnum.No Then
                    Return False
                Else
                    Return True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IBEntryAllowedForUser", gModuleName)
        Finally
            bPasingLevel = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Starts from True and clears it when the branch-HO lookup for the posting branch, account
    ''' branch and currency fails. It also clears it when pTrnHoCOdeH or pTrnHoCOde holds 0 after
    ''' the lookup, checking them in that order. Each case appends its own formatted message to
    ''' ErrorStr, and only one is added per call.
    ''' </summary>
    Private Function CheckInterBrAcExists(ByVal pCurrencyCode As String, ByVal pTrnHostBr As Integer, ByVal pAcHostBr As Integer) As Boolean
        Try
            Dim bBranchHoAccounts As New bBranchHOAccounts
            CheckInterBrAcExists = True

            Dim pTrnHoCOdeH As Double
            Dim pTrnHoCOde As Double
            Dim pAcHoCode As Double
            Dim pAcHoCodeH As Double
            Dim pLimit As Integer

            If (bBranchHoAccounts.GetBranchHOAccountsForInterBranch(1, pTrnHostBr, pAcHostBr, pCurrencyCode, pTrnHoCOdeH, pTrnHoCOde, pAcHoCode, pAcHoCodeH, pLimit) = False) Then
                CheckInterBrAcExists = False
                ' Trn0460 is formatted with the currency only. Trn0461 also takes the transaction
                ' host branch, and Trn0462 the account host branch.
                ErrorStr += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0460"), pCurrencyCode) & "|"
            Else
                If pTrnHoCOdeH = 0 Then
                    CheckInterBrAcExists = False
                    ErrorStr += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0461"), pCurrencyCode, pTrnHostBr) & "|"
                Else
                    If pTrnHoCOde = 0 Then
                        CheckInterBrAcExists = False
                        ErrorStr += String.Format(GetBusinessMessage(BusinessResource.TransResource, "Trn0462"), pCurrencyCode, pAcHostBr) & "|"
                    End If
                End If
            End If
            bBranchHoAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckInterBrAcExists", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Takes only the file name, with no branch or file-type filter, and returns the data layer's
    ''' table.
    ''' </summary>
    Public Function GetAccountGroups(ByVal pFileName As String) As DataTable
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            GetAccountGroups = objStaff.GetAccountGroups(pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountGroups", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the file name and returns the data layer's Boolean directly. Finally still clears
    ''' the reference after that value has been computed.
    ''' </summary>
    Public Function UpdateReturnAmount(sFileName As String) As Boolean
        Dim objStaff As dStaffSalary
        Try
            objStaff = New dStaffSalary
            Return objStaff.UpdateReturnAmount(sFileName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateReturnAmount", gModuleName)
        Finally
            objStaff = Nothing
        End Try
    End Function
End Class
