' Holds one fixed-deposit receipt reprint request as properties, loading it through the dFDReprint
' data class and saving it back. GetRecord, GetRecordByAuto and GetRecordByDeposit put the
' returned table in rsMain and copy row 0 into the properties through FillProperties.
' InsertUpdateRecord goes the other way: on update it first has RecordChanges log every compared
' column whose stored value differs from its property, then FillRs writes the properties into row
' 0 for the data class to save. PassReject and MarkDepositAsPrinted move a request through its
' Status values (1 after pass, 9 after reject, 2 once printed). IsValid checks the deposit, its
' account type and earlier requests before a new request, collecting every failure in ErrorStr.
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' An instance holds at most one loaded request at a time, in rsMain and the backing fields; each
''' successful load replaces both, so reuse an instance only for one request at a time.
''' </summary>
Public Class bFDReprint
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with each routine's name to LANVOVEXError in every Catch, so a rethrown error names
    ''' this class and the method it came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFDReprint"

    ''' <summary>
    ''' Key of the loaded request. FillProperties and InsertUpdateRecord read it from the Auto
    ''' column, but FillRs never writes it, so setting Auto_Renamed does not change which row gets
    ''' saved.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Besides being saved, the account number drives gBranchCode, gAccountType and gAcCurrency,
    ''' which give the branch for history entries and the account type checked in IsValid.
    ''' </summary>
    Private mvarAcno As Double 'local copy
    Private mvarDepositNo As Short 'local copy
    Private mvarOldReceiptAlpha As String 'local copy
    Private mvarOldReceiptNo As String 'local copy
    Private mvarNewReceiptAlpha As String 'local copy
    Private mvarNewReceiptNo As String 'local copy
    ''' <summary>
    ''' Object rather than Date so it can hold DBNull when the stored print date is null;
    ''' FillProperties keeps DBNull instead of turning it into a default date.
    ''' </summary>
    Private mvarPrintDate As Object     'local copy
    Private mvarReprintCode As Short 'local copy
    Private mvarRemark As String 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarIsAuthorised As Byte 'local copy
    ''' <summary>
    ''' Values set by this class are 1 (passed), 2 (printed) and 9 (rejected); unlike most fields,
    ''' FillRs writes it even when it is 0.
    ''' </summary>
    Private mvarStatus As Short 'local copy
    Private mvarReprintFromModule As Short 'local copy
    Private mvarPrintFromNode As Integer
    Private mvarDupReceiptChgPattern As Integer
    ''' <summary>
    ''' A charge of 0 is saved as null by FillRs, so stored 0 and stored null both load back as 0.
    ''' </summary>
    Private mvarDupReceiptCharges As Decimal
    ''' <summary>
    ''' Written by FillRs as it stands, so 0 is stored as 0, and it is not compared by
    ''' RecordChanges.
    ''' </summary>
    Private mvarDupReceiptChgMode As Short
    Private mvarDupReceiptChgAcNo As Double
    Private mvarTransactionCode As Integer

    ''' <summary>
    ''' Passed into every change-history entry. RecordChanges converts it with CType to Short, so a
    ''' value outside -32768 to 32767 raises OverflowException there and aborts the save.
    ''' </summary>
    Public CorrNode As Integer


    Public Property PrintFromNode() As Integer
        Get
            PrintFromNode = mvarPrintFromNode
        End Get
        Set(ByVal vData As Integer)
            mvarPrintFromNode = vData
        End Set
    End Property

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal vData As Integer)
            mvarAuto = vData
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal vData As Double)
            mvarAcno = vData
        End Set
    End Property

    Public Property DepositNo() As Short
        Get
            DepositNo = mvarDepositNo
        End Get
        Set(ByVal vData As Short)
            mvarDepositNo = vData
        End Set
    End Property

    Public Property OldReceiptAlpha() As String
        Get
            OldReceiptAlpha = mvarOldReceiptAlpha
        End Get
        Set(ByVal vData As String)
            mvarOldReceiptAlpha = vData
        End Set
    End Property

    Public Property OldReceiptNo() As String
        Get
            OldReceiptNo = mvarOldReceiptNo
        End Get
        Set(ByVal vData As String)
            mvarOldReceiptNo = vData
        End Set
    End Property

    Public Property NewReceiptAlpha() As String
        Get
            NewReceiptAlpha = mvarNewReceiptAlpha
        End Get
        Set(ByVal vData As String)
            mvarNewReceiptAlpha = vData
        End Set
    End Property

    Public Property NewReceiptNo() As String
        Get
            NewReceiptNo = mvarNewReceiptNo
        End Get
        Set(ByVal vData As String)
            mvarNewReceiptNo = vData
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any object, DBNull included; MarkDepositAsPrinted does not use this
    ''' property and converts its own argument with CDate instead.
    ''' </summary>
    Public Property PrintDate() As Object
        Get
            PrintDate = mvarPrintDate
        End Get
        Set(ByVal vData As Object)
            mvarPrintDate = vData
        End Set
    End Property

    Public Property ReprintCode() As Short
        Get
            ReprintCode = mvarReprintCode
        End Get
        Set(ByVal vData As Short)
            mvarReprintCode = vData
        End Set
    End Property

    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal vData As String)
            mvarRemark = vData
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal vData As Integer)
            mvarOperator = vData
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal vData As Integer)
            mvarSupervisor = vData
        End Set
    End Property

    Public Property IsAuthorised() As Byte
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal vData As Byte)
            mvarIsAuthorised = vData
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal vData As Short)
            mvarStatus = vData
        End Set
    End Property

    Public Property ReprintFromModule() As Short
        Get
            ReprintFromModule = mvarReprintFromModule
        End Get
        Set(ByVal vData As Short)
            mvarReprintFromModule = vData
        End Set
    End Property



    Public Property DupReceiptChgPattern() As Integer
        Get
            DupReceiptChgPattern = mvarDupReceiptChgPattern
        End Get
        Set(ByVal vData As Integer)
            mvarDupReceiptChgPattern = vData
        End Set
    End Property

    Public Property DupReceiptCharges() As Decimal
        Get
            DupReceiptCharges = mvarDupReceiptCharges
        End Get
        Set(ByVal vData As Decimal)
            mvarDupReceiptCharges = vData
        End Set
    End Property
    Public Property DupReceiptChgMode() As Short
        Get
            DupReceiptChgMode = mvarDupReceiptChgMode
        End Get
        Set(ByVal vData As Short)
            mvarDupReceiptChgMode = vData
        End Set
    End Property

    Public Property DupReceiptChgAcNo() As Double
        Get
            DupReceiptChgAcNo = mvarDupReceiptChgAcNo
        End Get
        Set(ByVal vData As Double)
            mvarDupReceiptChgAcNo = vData
        End Set
    End Property

    ''' <summary>
    ''' Backed by mvarCashierAuto, which is declared further down; declaration order of fields does
    ''' not matter in a class.
    ''' </summary>
    Public Property CashierAuto() As Integer
        Get
            CashierAuto = mvarCashierAuto
        End Get
        Set(ByVal vData As Integer)
            mvarCashierAuto = vData
        End Set
    End Property

    Public Property TransactionCode() As Integer
        Get
            TransactionCode = mvarTransactionCode
        End Get
        Set(ByVal vData As Integer)
            mvarTransactionCode = vData
        End Set
    End Property

    ''' <summary>
    ''' Status that MarkDepositAsPrinted writes once the new receipt has been printed.
    ''' </summary>
    Private Const vcFDPrinted As Byte = 2
    ''' <summary>
    ''' Status that PassReject sets on pass; the reject path writes the literal 9 instead of a
    ''' constant.
    ''' </summary>
    Private Const vcFDPrintRequestPass As Byte = 1

    Private mvarCashierAuto As Integer
    ''' <summary>
    ''' Shared by the loaders, FillProperties, FillRs and InsertUpdateRecord; only Rows(0) is ever
    ''' read or written. It starts as an empty table with no columns, so FillProperties or FillRs
    ''' before a load with rows fails on Rows(0) and is rethrown through LANVOVEXError.
    ''' </summary>
    Private rsMain As New DataTable

    ''' <summary>
    ''' IsValid appends each failure message followed by "|" and never clears the string, so
    ''' messages from an earlier call stay unless the caller resets it.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping null to 0, to "" for the text columns,
    ''' or to DBNull for PrintDate. Callers check Rows.Count first because Rows(0) on an empty table
    ''' throws. IIf returns Object, so each value is converted to the property's type on assignment;
    ''' a stored DepositNo above 32767, for example, overflows Short and is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Dim lrsMain As DataTable
        Const conRoutine As String = "FillRs"
        Try
            lrsMain = rsMain
            ' IIf always evaluates both branches; that is harmless here because reading a null
            ' column just returns DBNull.
            Auto_Renamed = IIf(IsDBNull(lrsMain.Rows(0).Item("Auto")), 0, lrsMain.Rows(0).Item("Auto"))
            Acno = IIf(IsDBNull(lrsMain.Rows(0).Item("ACNo")), 0, lrsMain.Rows(0).Item("ACNo"))
            DepositNo = IIf(IsDBNull(lrsMain.Rows(0).Item("DepositNo")), 0, lrsMain.Rows(0).Item("DepositNo"))
            OldReceiptAlpha = IIf(IsDBNull(lrsMain.Rows(0).Item("OldReceiptAlpha")), "", lrsMain.Rows(0).Item("OldReceiptAlpha"))
            OldReceiptNo = IIf(IsDBNull(lrsMain.Rows(0).Item("OldReceiptNo")), "", lrsMain.Rows(0).Item("OldReceiptNo"))
            NewReceiptAlpha = IIf(IsDBNull(lrsMain.Rows(0).Item("NewReceiptAlpha")), "", lrsMain.Rows(0).Item("NewReceiptAlpha"))
            NewReceiptNo = IIf(IsDBNull(lrsMain.Rows(0).Item("NewReceiptNo")), "", lrsMain.Rows(0).Item("NewReceiptNo"))
            PrintDate = IIf(IsDBNull(lrsMain.Rows(0).Item("PrintDate")), DBNull.Value, lrsMain.Rows(0).Item("PrintDate"))
            ReprintCode = IIf(IsDBNull(lrsMain.Rows(0).Item("ReprintCode")), 0, lrsMain.Rows(0).Item("ReprintCode"))
            Remark = IIf(IsDBNull(lrsMain.Rows(0).Item("Remark")), "", lrsMain.Rows(0).Item("Remark"))
            Operator_Renamed = IIf(IsDBNull(lrsMain.Rows(0).Item("Operator")), 0, lrsMain.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(lrsMain.Rows(0).Item("Supervisor")), 0, lrsMain.Rows(0).Item("Supervisor"))
            IsAuthorised = IIf(IsDBNull(lrsMain.Rows(0).Item("IsAuthorised")), 0, lrsMain.Rows(0).Item("IsAuthorised"))
            Status = IIf(IsDBNull(lrsMain.Rows(0).Item("Status")), 0, lrsMain.Rows(0).Item("Status"))
            ReprintFromModule = IIf(IsDBNull(lrsMain.Rows(0).Item("ReprintFromModule")), 0, lrsMain.Rows(0).Item("ReprintFromModule"))
            ' Column lookup by name in a DataTable falls back to a case-insensitive match, so
            ' "printfromnode" here and "PrintFromNode" in FillRs name the same column.
            PrintFromNode = IIf(IsDBNull(lrsMain.Rows(0).Item("printfromnode")), 0, lrsMain.Rows(0).Item("printfromnode"))
            DupReceiptChgPattern = IIf(IsDBNull(lrsMain.Rows(0).Item("DupReceiptChgPattern")), 0, lrsMain.Rows(0).Item("DupReceiptChgPattern"))
            DupReceiptCharges = IIf(IsDBNull(lrsMain.Rows(0).Item("DupReceiptCharges")), 0, lrsMain.Rows(0).Item("DupReceiptCharges"))
            DupReceiptChgMode = IIf(IsDBNull(lrsMain.Rows(0).Item("DupReceiptChgMode")), 0, lrsMain.Rows(0).Item("DupReceiptChgMode"))
            DupReceiptChgAcNo = IIf(IsDBNull(lrsMain.Rows(0).Item("DupReceiptChgAcNo")), 0, lrsMain.Rows(0).Item("DupReceiptChgAcNo"))
            CashierAuto = IIf(IsDBNull(lrsMain.Rows(0).Item("CashierAuto")), 0, lrsMain.Rows(0).Item("CashierAuto"))
            TransactionCode = IIf(IsDBNull(lrsMain.Rows(0).Item("TransactionCode")), 0, lrsMain.Rows(0).Item("TransactionCode"))
            lrsMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain before a save, turning 0 and "" into null so a
    ''' column that loaded as null is saved as null again. Example: stored ReprintCode null loads as
    ''' 0 and is written back as null; a stored 0 is also written back as null. Auto is not written,
    ''' so the key already in the row stays.
    ''' </summary>
    Private Sub FillRs()
        Dim lrsMain As DataTable
        Const conRoutine As String = "FillRs"
        Try

            lrsMain = rsMain
            lrsMain.Rows(0).Item("ACNo") = IIf(Acno = 0, DBNull.Value, Acno)
            lrsMain.Rows(0).Item("DepositNo") = IIf(DepositNo = 0, DBNull.Value, DepositNo)
            lrsMain.Rows(0).Item("OldReceiptAlpha") = IIf(OldReceiptAlpha = "", DBNull.Value, OldReceiptAlpha)
            lrsMain.Rows(0).Item("OldReceiptNo") = IIf(OldReceiptNo = "", DBNull.Value, OldReceiptNo)
            lrsMain.Rows(0).Item("NewReceiptAlpha") = IIf(NewReceiptAlpha = "", DBNull.Value, NewReceiptAlpha)
            lrsMain.Rows(0).Item("NewReceiptNo") = IIf(NewReceiptNo = "", DBNull.Value, NewReceiptNo)
            ' IsNothing(DBNull.Value) is False, so a DBNull loaded by FillProperties passes
            ' through unchanged, while a PrintDate left as Nothing becomes DBNull.
            lrsMain.Rows(0).Item("PrintDate") = IIf(IsNothing(PrintDate) = True, DBNull.Value, PrintDate)
            lrsMain.Rows(0).Item("ReprintCode") = IIf(ReprintCode = 0, DBNull.Value, ReprintCode)
            lrsMain.Rows(0).Item("Remark") = IIf(Remark = "", DBNull.Value, Remark)
            lrsMain.Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            lrsMain.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            lrsMain.Rows(0).Item("IsAuthorised") = IIf(IsAuthorised = 0, DBNull.Value, IsAuthorised)
            lrsMain.Rows(0).Item("ReprintFromModule") = IIf(ReprintFromModule = 0, DBNull.Value, ReprintFromModule)
            ' Status, DupReceiptChgMode and TransactionCode are written as they stand, so for
            ' these three a 0 is stored as 0 rather than null.
            lrsMain.Rows(0).Item("Status") = Status
            lrsMain.Rows(0).Item("PrintFromNode") = IIf(PrintFromNode = 0, DBNull.Value, PrintFromNode)
            lrsMain.Rows(0).Item("DupReceiptChgPattern") = IIf(DupReceiptChgPattern = 0, DBNull.Value, DupReceiptChgPattern)
            lrsMain.Rows(0).Item("DupReceiptCharges") = IIf(DupReceiptCharges = 0, DBNull.Value, DupReceiptCharges)
            lrsMain.Rows(0).Item("DupReceiptChgMode") = DupReceiptChgMode
            lrsMain.Rows(0).Item("DupReceiptChgAcNo") = IIf(DupReceiptChgAcNo = 0, DBNull.Value, DupReceiptChgAcNo)
            lrsMain.Rows(0).Item("CashierAuto") = IIf(CashierAuto = 0, DBNull.Value, CashierAuto)
            lrsMain.Rows(0).Item("TransactionCode") = TransactionCode

            lrsMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Sub

    Private Sub SaveAll()

    End Sub
    ''' <summary>
    ''' Finds a request by account number and new receipt number. On a match it fills the properties
    ''' and returns True; with no rows the function ends without assigning a result, so it returns
    ''' False, the properties keep their old values, and rsMain is left as the empty result.
    ''' </summary>
    Public Function GetRecord( _
                              ByVal pAcNo As Double, _
                              ByVal pNewReceiptNo As String, _
                              Optional ByVal dt As DataTable = Nothing _
                              ) As Boolean
        Dim rsTemp As New dFDReprint
        Const conSubName As String = "GetRecord"
        Try

            rsTemp = New dFDReprint
            ' The empty string and Nothing are passed through to the data class as its remaining
            ' arguments.
            rsMain = rsTemp.GetRecord( _
                                         pAcNo, _
                                         pNewReceiptNo, _
                                         "", _
                                         Nothing)


            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            rsTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads a request by its Auto key the same way as GetRecord. InsertUpdateRecord also calls it
    ''' with 0 to obtain a table for a new row, and PassReject calls it before updating.
    ''' </summary>
    Public Function GetRecordByAuto( _
                              ByVal pAuto As Integer, _
                              Optional ByRef sQuery As Object = Nothing, _
                              Optional ByVal dt As DataTable = Nothing _
                              ) As Boolean
        Dim rsTemp As New dFDReprint
        Const conSubName As String = "GetRecordByAuto"
        Try

            rsTemp = New dFDReprint
            rsMain = rsTemp.GetRecordByAuto( _
                                         pAuto, _
                                         "", _
                                         Nothing)


            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            rsTemp = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the deposit's latest request. Returns True only when one is found; otherwise the
    ''' properties keep their previous values.
    ''' </summary>
    Public Function GetRecordByDeposit(ByVal pAcNo As Double, ByVal pDepositNo As Integer) As Boolean
        Const conSubName As String = "GetRecordByDeposit"
        Try
            ' rsMain is replaced even when the result is empty, so a following update without a
            ' successful load has no Rows(0) to write.
            rsMain = New dFDReprint().GetRecordByDeposit(pAcNo, pDepositNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties as a new request or over the loaded one. On update the history is
    ''' written column by column by RecordChanges before the row is overwritten; on a successful
    ''' insert a single "new request" history entry is added instead. The result is the data class's
    ''' save result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim rsTemp As New dFDReprint
        Const conSubName As String = "InsertUpdateRecord"
        Try

            rsTemp = New dFDReprint

            ' Or evaluates both sides. Every insert starts from a fresh table so the new row is
            ' not added beside an earlier loaded row; an update with rsMain already set reuses the
            ' loaded table, so the record must be loaded first, as PassReject does.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' FillRs writes Rows(0), so on insert the added row receives the values only when
                ' this lookup for Auto 0 returns no rows; if it returned rows, FillProperties
                ' would also overwrite the properties.
                GetRecordByAuto(0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow)
            Else
                ' Must run before FillRs: the row still holds the stored values to compare with
                ' the properties, whereas after FillRs both sides would match and nothing would be
                ' logged.
                RecordChanges(rsMain)
            End If

            FillRs()
            InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)
            ' The key is read back from the row after the save, so a new request's Auto is
            ' available to the history entry below and to the caller; it stays 0 if the column is
            ' still null.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            rsTemp = Nothing
            ' Only successful inserts get this entry; updates are logged field by field by
            ' RecordChanges.
            If InsertUpdateRecord AndAlso UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' A request created already authorised passes the operator in both user positions
                ' with flag 1; otherwise those two arguments are 0.
                If IsAuthorised = 1 Then
                    ADDChangeHistory(gBranchCode(Me.Acno), "FDREPRINT", "AUTO", Auto_Renamed, "New FD Reprint Request For A/c :" & Me.Acno, Me.Acno, Me.DepositNo, Operator_Renamed, Operator_Renamed, 1, CorrNode, Auto_Renamed)
                Else
                    ADDChangeHistory(gBranchCode(Me.Acno), "FDREPRINT", "AUTO", Auto_Renamed, "New FD Reprint Request For A/c :" & Me.Acno, Me.Acno, Me.DepositNo, Operator_Renamed, 0, 0, CorrNode, Auto_Renamed)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the filters unchanged to dFDReprint; the defaults of 0 are passed as 0, and what 0
    ''' selects is decided there.
    ''' </summary>
    Public Function GetUnAuthorisedList( _
                                        Optional ByVal pAcNo As Double = 0, _
                                        Optional ByVal pBranchCode As Integer = 0, _
                                        Optional ByVal pSpr As Integer = 0 _
                                       ) As DataTable
        Try
            Dim rsTemp As New dFDReprint
            GetUnAuthorisedList = rsTemp.GetUnAuthorisedList(pAcNo, pBranchCode, pSpr)
        Catch ex As Exception
            Const conSubName As String = "GetUnAuthorisedList"
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account filter to dFDReprint and returns its table as it stands.
    ''' </summary>
    Public Function GetListToPrint( _
                                        Optional ByVal pAcNo As Double = 0 _
                                       ) As DataTable
        Try
            Dim rsTemp As New dFDReprint
            rsTemp = New dFDReprint
            GetListToPrint = rsTemp.GetListToPrint(pAcNo)
        Catch ex As Exception
            Const conSubName As String = "GetListToPrint"
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Forwards the option, account type, branch and to-account-type filters unchanged to
    ''' dFDReprint and returns its table.
    ''' </summary>
    Public Function GetListByOptionForPrint(
                                     Optional ByVal pTrnType As Solroza.Banking.CBS.Enums.EnumClass.TrnFDOptionEnum = Enums.EnumClass.TrnFDOptionEnum.Null, _
                                     Optional ByVal pAcType As Integer = 0, _
                                     Optional ByVal plngBrCode As Integer = 0, Optional ByVal pToAcType As Integer = 0) As DataTable
        Try

            Dim fdReprint As New dFDReprint
            fdReprint = New dFDReprint
            Return fdReprint.GetListByOptionForPrint(pTrnType, pAcType, plngBrCode, pToAcType)

        Catch ex As Exception
            Const conSubName As String = "GetListByOptionForPrint"
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Loads request pnAuto into this object, marks it authorised by supervisor pnSpr, sets Status
    ''' 1 on pass or 9 on reject, saves it through InsertUpdateRecord's update path and updates the
    ''' change history with flag 1 for pass or 0 for reject. Returns True only when the request
    ''' exists, the option is Pass or Reject and the save succeeds; any other option saves nothing.
    ''' Example: Status 0 passed by supervisor 15 logs Status 0 to 1, while Supervisor and
    ''' IsAuthorised change without entries because RecordChanges does not compare them.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, ByVal pnAuto As Integer, _
                        ByVal pntPassReject As Enums.EnumClass.TransactionPassRejectEnum) As Boolean
        Const conSubName As String = "PassReject"
        Dim llReturn As Boolean
        Dim lBusDate As Object, lContinue As Boolean
        Try
            lBusDate = gWorkingDateOfHO()

            PassReject = False

            ' Loading replaces this object's properties, so any values set on it before the call
            ' are lost.
            If GetRecordByAuto(pnAuto) Then
                Me.IsAuthorised = 1
                Me.Supervisor = pnSpr
                If pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    Me.Status = vcFDPrintRequestPass

                    ' The update path reuses rsMain just loaded, so RecordChanges compares it
                    ' against the new Status and Supervisor values.
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                        UpdateChangeHistory(
                                          gBranchCode(Me.Acno), "FDREPRINT", Me.Acno, pnSpr, 1, 0, pnAuto, 0)
                        PassReject = True
                    End If
                ElseIf pntPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    Me.Status = 9
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then
                        UpdateChangeHistory(
                                         gBranchCode(Me.Acno), "FDREPRINT", Me.Acno, pnSpr, 0, 0, pnAuto, 0)
                        PassReject = True
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs every check without stopping at the first failure, so ErrorStr ends up with all
    ''' reasons, and returns False if any check failed. It uses this object's Acno and DepositNo,
    ''' which must be set first; the latest earlier request is loaded into a separate bFDReprint so
    ''' this object's properties are not overwritten.
    ''' </summary>
    Public Function IsValid() As Boolean
        '1.Receipt Should not be in custody
        '2.Duplicate Receipt  can be reprinted again if it is allready printed once.
        Dim lngAcType As Integer
        Const conSubName As String = "IsValid"
        Dim lBankDeposit As New bDepositMaster
        Dim objFDReprint As dFDReprint
        Dim lFDReprint As New bFDReprint
        Dim lAccountType As New bAccountType
        Try
            IsValid = True
            lBankDeposit = New bDepositMaster
            lFDReprint = New bFDReprint
            lAccountType = New bAccountType
            ' The account type comes from the account number and is used later with the account's
            ' currency to load the type's settings.
            lngAcType = gAccountType(Acno)
            ' When the deposit is not found, Msg0661 is added and the three deposit checks below
            ' are skipped.
            If lBankDeposit.GetRecord(Acno, DepositNo, Nothing) Then
                If lBankDeposit.Status = 9 Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0660") & "|"
                    IsValid = False
                End If
                If lBankDeposit.ReceiptInCustody = 1 Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0663") & "|"
                    IsValid = False
                End If
                ' A receipt that was never printed cannot be reprinted, which fits the note above
                ' that only an already printed receipt qualifies.
                If lBankDeposit.FDRprinted = 0 Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0664") & "|"
                    IsValid = False
                End If
            Else
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0661") & "|"
                IsValid = False
            End If
            If lFDReprint.GetRecordByDeposit(Acno, DepositNo) Then
                ' The deposit's latest reprint request blocks a new one when it has Status 9, the
                ' value PassReject sets on reject. This applies only when its NewReceiptNo is null,
                ' empty or only spaces.
                If lFDReprint.Status = 9 Then
                    If String.IsNullOrEmpty(lFDReprint.NewReceiptNo) OrElse lFDReprint.NewReceiptNo.Trim() = "" Then
                        Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0665") & "|"
                        IsValid = False
                    End If
                End If
            End If

            ' When no account type record is found, the ReceiptIssue check is skipped and no
            ' message is added.
            If lAccountType.GetRecord(lngAcType, gAcCurrency(Acno)) Then
                If lAccountType.ReceiptIssue = 0 Then
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0666") & "|"
                    IsValid = False
                End If
            End If

            objFDReprint = New dFDReprint
            ' This message is literal text rather than a resource message, unlike the other
            ' checks.
            If objFDReprint.IsUnAuthoRequestPending(Acno, DepositNo) = True Then
                Me.ErrorStr = Me.ErrorStr & "UnAuthorised Reprint Request is Pending for given deposit " & "|" 'Status pending/ UnAuthorirequest Pending Case/
                IsValid = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        Finally
            objFDReprint = Nothing
            lFDReprint = Nothing
            lBankDeposit = Nothing
            lAccountType = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Records that request pAuto has been printed: it sets PrintDate, NewReceiptNo, PrintFromNode,
    ''' Status 2 and OldReceiptNo on its own copy of the row and saves it. It does not use rsMain
    ''' and does not update this object's properties. Returns False without saving when the key is
    ''' not found.
    ''' </summary>
    Public Function MarkDepositAsPrinted( _
                    ByVal pAuto As Integer, _
                    ByVal pPrintDate As Object, _
                    ByVal pNewReceiptNo As String, _
                    ByVal pPrintNode As Integer _
                    ) As Boolean
        Const conSubName As String = "MarkDepositAsPrinted"
        Dim ldt As New DataTable
        Dim rsTemp As New dFDReprint
        Try

            rsTemp = New dFDReprint
            ldt = rsTemp.GetRecordByAuto(pAuto)

            If ldt.Rows.Count = 0 Then
                Return False
            End If

            ' RecordChanges compares the stored row with this object's current properties before
            ' the edits below, so the history entries show differences from the loaded object, not
            ' the print changes themselves; it also takes the branch and account from Me.Acno.
            RecordChanges(ldt)
            ' CDate throws for Nothing, DBNull or text that is not a date. The error reaches the
            ' caller through LANVOVEXError.
            ldt.Rows(0).Item("PrintDate") = CDate(pPrintDate)
            ldt.Rows(0).Item("NewReceiptNo") = pNewReceiptNo
            ldt.Rows(0).Item("PrintFromNode") = pPrintNode
            ldt.Rows(0).Item("Status") = vcFDPrinted
            ' The value comes from this object's property, so the object should hold the same
            ' request, for example loaded with GetRecordByAuto(pAuto), or the stored OldReceiptNo
            ' is replaced by whatever the property holds.
            ldt.Rows(0).Item("OldReceiptNo") = OldReceiptNo

            Return rsTemp.InsertUpdateRecord(ldt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function
#Region " Receipt Printing Functions "
    ''' <summary>
    ''' Forwards the account filter to dFDReprint's receipt printing query and returns its table.
    ''' </summary>
    Public Function GetReceiptPrinting( _
                                        Optional ByVal pAcNo As Double = 0 _
                                       ) As DataTable
        Try
            Dim rsTemp As New dFDReprint
            rsTemp = New dFDReprint
            GetReceiptPrinting = rsTemp.GetReceiptPrinting(pAcNo)
        Catch ex As Exception
            Const conSubName As String = "GetReceiptPrinting"
            Throw LANVOVEXError(ex, conSubName, g_modName)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Compares row 0 of the given table with the properties and adds one change entry for each of
    ''' 15 columns that differ, all under one batch number. A null stored value counts as "" or 0,
    ''' so null against an empty property is no change. Supervisor, IsAuthorised, DupReceiptChgMode,
    ''' DupReceiptChgAcNo, Acno and DepositNo are not compared.
    ''' </summary>
    Private Sub RecordChanges(ByVal rshist As DataTable)
        Const conSubName As String = "RecordChanges"
        Dim lngBranchCode As Integer
        Dim objChg As New bChangeHistory
        Dim pNum As New bRunningNumbers
        Dim lWorkingDate As Date
        Dim lDataRow As DataRow

        Dim llngAuto As Integer

        Try
            lngBranchCode = gBranchCode(Me.Acno)
            ' A batch number is taken on every call, even when no column differs and no entry is
            ' written.
            llngAuto = pNum.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            pNum = Nothing
            ' The working date of the account's branch is stamped on every entry of this batch.
            lWorkingDate = FetchWorkingDate(lngBranchCode)
            lDataRow = rshist.Rows(0)
            ' Example: stored null against property "" adds nothing; stored "A" against "B" adds
            ' an entry with old "A" and new "B". The & "" in the arguments turns a null old value
            ' into text.
            If IIf(IsDBNull(lDataRow.Item("OldReceiptAlpha")), "", lDataRow.Item("OldReceiptAlpha")) <> Me.OldReceiptAlpha Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "OldReceiptAlpha", _
                                        lDataRow.Item("OldReceiptAlpha") & "", _
                                        "Old Old Receipt Alpha:" & lDataRow.Item("OldReceiptAlpha") & "", _
                                        Me.OldReceiptAlpha, _
                                        "New OldReceiptAlpha No:" & Me.OldReceiptAlpha, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If
            If IIf(IsDBNull(lDataRow.Item("OldReceiptNo")), "", lDataRow.Item("OldReceiptNo")) <> Me.OldReceiptNo Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "OldReceiptNo", _
                                        lDataRow.Item("OldReceiptNo") & "", _
                                        "Old OldReceiptNo:" & lDataRow.Item("OldReceiptNo") & "", _
                                        Me.OldReceiptNo, _
                                        "New OldReceiptNo:" & Me.OldReceiptNo, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If


            If IIf(IsDBNull(lDataRow.Item("NewReceiptAlpha")), "", lDataRow.Item("NewReceiptAlpha")) <> Me.NewReceiptAlpha Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "NewReceiptAlpha", _
                                        lDataRow.Item("NewReceiptAlpha") & "", _
                                        "Old New Receipt Alpha:" & lDataRow.Item("NewReceiptAlpha") & "", _
                                        Me.NewReceiptAlpha, _
                                        "New New Receipt Alpha:" & Me.NewReceiptAlpha, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If
            If IIf(IsDBNull(lDataRow.Item("NewReceiptNo")), "", lDataRow.Item("NewReceiptNo")) <> Me.NewReceiptNo Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "NewReceiptNo", _
                                        lDataRow.Item("NewReceiptNo") & "", _
                                        "Old New Receipt No:" & lDataRow.Item("NewReceiptNo") & "", _
                                        Me.NewReceiptNo, _
                                        "New New Receipt No:" & Me.NewReceiptNo, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            ' PrintDate may be DBNull on either side, so it goes through CompareDate instead of
            ' the IIf and <> pattern used for the other columns.
            If Not CompareDate(lDataRow.Item("PrintDate"), Me.PrintDate) Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "PrintDate", _
                                        lDataRow.Item("PrintDate") & "", _
                                        "Old Print Date:" & lDataRow.Item("PrintDate"), _
                                        Me.PrintDate, _
                                        "New Print Date:" & Me.PrintDate, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            ' The stored value is an Object compared late-bound with the Short property; stored
            ' null and stored 0 both equal a property of 0.
            If IIf(IsDBNull(lDataRow.Item("ReprintCode")), 0, lDataRow.Item("ReprintCode")) <> Me.ReprintCode Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "ReprintCode", _
                                        lDataRow.Item("ReprintCode") & "", _
                                        "Old ReprintCode:" & lDataRow.Item("ReprintCode") & "", _
                                        Me.ReprintCode, _
                                        "New ReprintCode:" & Me.ReprintCode, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            If IIf(IsDBNull(lDataRow.Item("Remark")), "", lDataRow.Item("Remark")) <> Me.Remark Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "Remark", _
                                        lDataRow.Item("Remark") & "", _
                                        "Old Remark:" & lDataRow.Item("Remark") & "", _
                                        Me.Remark, _
                                        "New Remark:" & Me.Remark, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If


            If IIf(IsDBNull(lDataRow.Item("Operator")), 0, lDataRow.Item("Operator")) <> Me.Operator_Renamed Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "Operator", _
                                        lDataRow.Item("Operator") & "", _
                                        "Old Operator:" & lDataRow.Item("Operator") & "", _
                                        Me.Operator_Renamed, _
                                        "New Operator:" & Me.Operator_Renamed, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            ' Example: a stored Status of 0 against a property of 1, as PassReject sets on pass,
            ' adds an entry with old "0" and new 1.
            If IIf(IsDBNull(lDataRow.Item("Status")), 0, lDataRow.Item("Status")) <> Me.Status Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "Status", _
                                        lDataRow.Item("Status") & "", _
                                        "Old Status:" & lDataRow.Item("Status") & "", _
                                        Me.Status, _
                                        "New Status:" & Me.Status, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            If IIf(IsDBNull(lDataRow.Item("ReprintFromModule")), 0, lDataRow.Item("ReprintFromModule")) <> Me.ReprintFromModule Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "ReprintFromModule", _
                                        lDataRow.Item("ReprintFromModule") & "", _
                                        "Old ReprintFromModule:" & lDataRow.Item("ReprintFromModule") & "", _
                                        Me.ReprintFromModule, _
                                        "New ReprintFromModule:" & Me.ReprintFromModule, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            If IIf(IsDBNull(lDataRow.Item("printfromnode")), 0, lDataRow.Item("printfromnode")) <> Me.PrintFromNode Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "printfromnode", _
                                        lDataRow.Item("printfromnode") & "", _
                                        "Old printfromnode:" & lDataRow.Item("printfromnode") & "", _
                                        Me.PrintFromNode, _
                                        "New printfromnode:" & Me.PrintFromNode, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            If IIf(IsDBNull(lDataRow.Item("DupReceiptChgPattern")), 0, lDataRow.Item("DupReceiptChgPattern")) <> Me.DupReceiptChgPattern Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "DupReceiptChgPattern", _
                                        lDataRow.Item("DupReceiptChgPattern") & "", _
                                        "Old DupReceiptChgPattern:" & lDataRow.Item("DupReceiptChgPattern") & "", _
                                        Me.DupReceiptChgPattern, _
                                        "New DupReceiptChgPattern:" & Me.DupReceiptChgPattern, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            ' Stored null and stored 0 both match a property of 0, mirroring FillRs, which saves 0
            ' as null.
            If IIf(IsDBNull(lDataRow.Item("DupReceiptCharges")), 0, lDataRow.Item("DupReceiptCharges")) <> Me.DupReceiptCharges Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "DupReceiptCharges", _
                                        lDataRow.Item("DupReceiptCharges") & "", _
                                        "Old DupReceiptCharges:" & lDataRow.Item("DupReceiptCharges") & "", _
                                        Me.DupReceiptCharges, _
                                        "New DupReceiptCharges:" & Me.DupReceiptCharges, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If


            If IIf(IsDBNull(lDataRow.Item("CashierAuto")), 0, lDataRow.Item("CashierAuto")) <> Me.CashierAuto Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "CashierAuto", _
                                        lDataRow.Item("CashierAuto") & "", _
                                        "Old CashierAuto:" & lDataRow.Item("CashierAuto") & "", _
                                        Me.CashierAuto, _
                                        "New CashierAuto:" & Me.CashierAuto, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

            If IIf(IsDBNull(lDataRow.Item("TransactionCode")), 0, lDataRow.Item("TransactionCode")) <> Me.TransactionCode Then
                Call objChg.AddChanges(lngBranchCode, _
                                        llngAuto, _
                                        "FDReprint", _
                                        "TransactionCode", _
                                        lDataRow.Item("TransactionCode") & "", _
                                        "Old TransactionCode:" & lDataRow.Item("TransactionCode") & "", _
                                        Me.TransactionCode, _
                                        "New TransactionCode:" & Me.TransactionCode, _
                                        Me.Acno, Me.DepositNo, _
                                        lWorkingDate, _
                                        Me.Operator_Renamed, 0, 0, CType(CorrNode, Short), DBNull.Value, Me.Acno, Me.DepositNo)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, conSubName, g_modName)
        Finally
            ' The helper references are released in Finally so they are dropped on both the normal
            ' and the error path.
            objChg = Nothing
            pNum = Nothing
        End Try
    End Sub


End Class
