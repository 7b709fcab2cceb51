' Loads, edits and saves one record of cheques received from a clearing house, and when an update
' marks the record as dispatched to branches it also posts the matching GL vouchers. Each loader
' asks dChequesRecdClgHouse for a DataTable, keeps it in rsMain and copies row 0 into the
' properties through FillProperties. InsertUpdateRecord goes the other way: FillRs copies the
' properties into row 0 before saving. On an update with BranchWiseDataDispatched = 1 and a
' non-empty BranchDataListForGLEntries, InsertUpdateRecord runs
' checkValidityForGLVchDuringDispatch and then GenerateGLVchsWhenIwClgDispToBranches, which post
' through bDailyTransactions. Callers set ToGenerateGLEntries, BranchDataListForGLEntries,
' DispNodeId and DispOperator before saving, and read the outcome from ErrorStr, MessageDisplay,
' VoucherGenMsg or the NotifyEventMsg event.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Every loader replaces rsMain, and the mvar fields below mirror its first row. Most methods
''' therefore depend on whichever loader ran last.
''' </summary>
Public Class bChequesRecdClgHouse
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch so wrapped exceptions name this class as their source.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequesRecdClgHouse"

    ''' <summary>
    ''' This holds the record key, filled from the "Auto" column. FillRs never writes it back, so
    ''' the key only ever comes from the table. Other code passes it to bInwardClearingFile.GetList
    ''' and to UpdateStatusBranchWiseDataGeneration.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarEntryBranchCode As Integer 'local copy
    Private mvarCityCode As Short 'local copy
    ''' <summary>
    ''' This is typed Object so it can hold DBNull.Value when the ClgDate column is null. FillRs
    ''' writes it back unchanged.
    ''' </summary>
    Private mvarClgDate As Object 'local copy
    Private mvarClgType As Short 'local copy
    Private mvarNoofCheques As Integer 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    ''' <summary>
    ''' Messages end with "|". The loaders overwrite this text. checkValidityForGLVchDuringDispatch
    ''' appends to it without clearing it first, so earlier text is kept.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Within this class only GenerateChequesRecdEntries writes this field. It overwrites it with
    ''' the credit voucher text and then appends the debit voucher text.
    ''' </summary>
    Public VoucherGenMsg As String
    ''' <summary>
    ''' This is the Amount as it was loaded. GetRecord, GetRecordByCity_Tp_Dt and
    ''' GetAlreadySendRecord set it, but GetRecordByDate_Type_FileName does not.
    ''' </summary>
    Private crOLDAmount As Decimal

    Private mvarSend As Short
    Private mvarSendOpr As Integer
    Private mvarNodeID As Integer
    Private mvarMICRFileName As String
    Private mvarFileWithHdrFtr As Short
    Private mvarFileWithFiller As Short
    Private mvarBankWiseEntryGenerated As Short
    Private mvarBranchWiseEntryGenerated As Short
    Private mvarBranchWiseDataDispatched As Short
    ''' <summary>
    ''' Both GL methods overwrite this flag. It is True only when the city's ClearingGLAc was looked
    ''' up and is non-zero.
    ''' </summary>
    Private mvarCheckGLAcNo As Boolean


    'Events
    Public Event NotifyEventMsg(ByVal strMsg As String)
    ''' <summary>
    ''' GenerateGLVchsWhenIwClgDispToBranches stamps this on every voucher it writes, as both the
    ''' entry node and the authorisation node. DispOperator is used the same way, as both the
    ''' operator and the supervisor.
    ''' </summary>
    Public DispNodeId As Integer
    Public DispOperator As Integer
    ''' <summary>
    ''' When False, the city's clearing GL account is not looked up, so it stays 0. Both GL methods
    ''' then skip every voucher.
    ''' </summary>
    Public ToGenerateGLEntries As Boolean
    ''' <summary>
    ''' The list is pipe-separated, and each segment has caret-separated fields: cheque count,
    ''' amount, branch id, and a value passed to UpdateStatusBranchWiseDataGeneration. For example,
    ''' "12^4500.50^7^31|5^800^9^32|" splits into three segments, the last one empty. The loops only
    ''' run to UBound - 1, so they handle two branches, and the list must end with "|" or its last
    ''' branch is skipped.
    ''' </summary>
    Public BranchDataListForGLEntries As String
    ''' <summary>
    ''' GenerateGLVchsWhenIwClgDispToBranches resets this text and then builds it up. Each voucher
    ''' adds a "|"-terminated message, and a closing line names the scroll.
    ''' </summary>
    Public MessageDisplay As String
    ''' <summary>
    ''' This is the row buffer shared by all loaders, FillProperties, FillRs and InsertUpdateRecord.
    ''' Only row 0 is ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Callers must make sure rsMain has at least one row, because row 0 is read without a check.
    ''' Null columns become 0, or "" for MICRFileName, but ClgDate keeps DBNull. With Option Strict
    ''' Off, the Object that IIf returns is converted implicitly to each property's type, so a value
    ''' outside Short range throws here.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                EntryBranchCode = IIf(IsDBNull(.Rows(0)("EntryBranchCode")), 0, .Rows(0)("EntryBranchCode"))
                CityCode = IIf(IsDBNull(.Rows(0)("CityCode")), 0, .Rows(0)("CityCode"))
                ClgDate = IIf(IsDBNull(.Rows(0)("ClgDate")), DBNull.Value, .Rows(0)("ClgDate"))
                ClgType = IIf(IsDBNull(.Rows(0)("ClgType")), 0, .Rows(0)("ClgType"))
                NoOfCheques = IIf(IsDBNull(.Rows(0)("NoofCheques")), 0, .Rows(0)("NoofCheques"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Send = IIf(IsDBNull(.Rows(0)("Send")), 0, .Rows(0)("Send"))
                SendOpr = IIf(IsDBNull(.Rows(0)("SendOpr")), 0, .Rows(0)("SendOpr"))
                MICRFileName = IIf(IsDBNull(.Rows(0)("MICRFileName")), "", .Rows(0)("MICRFileName"))
                BankWiseEntryGenerated = IIf(IsDBNull(.Rows(0)("BankWiseEntryGenerated")), 0, .Rows(0)("BankWiseEntryGenerated"))
                BranchWiseEntryGenerated = IIf(IsDBNull(.Rows(0)("BranchWiseEntryGenerated")), 0, .Rows(0)("BranchWiseEntryGenerated"))
                BranchWiseDataDispatched = IIf(IsDBNull(.Rows(0)("BranchWiseDataDispatched")), 0, .Rows(0)("BranchWiseDataDispatched"))
                FileWithHdrFtr = IIf(IsDBNull(.Rows(0)("FileWithHdrFtr")), 0, .Rows(0)("FileWithHdrFtr"))
                FileWithFiller = IIf(IsDBNull(.Rows(0)("FileWithFiller")), 0, .Rows(0)("FileWithFiller"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' This is the reverse of FillProperties. Zero or empty values for CityCode, ClgType,
    ''' NoOfCheques, Amount, OperatorID, Supervisor, SendOpr and MICRFileName are stored as DBNull.
    ''' The flag columns store 0 as-is. For example, CityCode 0 is saved as null and reads back as
    ''' 0, so zero and null cannot be told apart after a round trip.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("EntryBranchCode") = EntryBranchCode
                .Rows(0)("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
                .Rows(0)("ClgDate") = ClgDate
                .Rows(0)("ClgType") = IIf(ClgType = 0, DBNull.Value, ClgType)
                .Rows(0)("NoofCheques") = IIf(NoOfCheques = 0, DBNull.Value, NoOfCheques)
                .Rows(0)("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0)("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Status") = Status
                .Rows(0)("Send") = mvarSend
                .Rows(0)("SendOpr") = IIf(mvarSendOpr = 0, DBNull.Value, mvarSendOpr)
                .Rows(0)("MICRFileName") = IIf(MICRFileName = "", DBNull.Value, MICRFileName)
                .Rows(0)("BankWiseEntryGenerated") = BankWiseEntryGenerated
                .Rows(0)("BranchWiseEntryGenerated") = BranchWiseEntryGenerated
                .Rows(0)("BranchWiseDataDispatched") = BranchWiseDataDispatched
                .Rows(0)("FileWithHdrFtr") = mvarFileWithHdrFtr
                .Rows(0)("FileWithFiller") = mvarFileWithFiller
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' This replaces rsMain whether or not a row is found. When nothing matches, it returns False
    ''' and the properties keep their previous values. InsertUpdateRecord calls it with 0 and then
    ''' appends a new row to the table it gets back.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Try
            Dim dRef As New dChequesRecdClgHouse
            rsMain = dRef.GetRecord(lgAuto)
            dRef = Nothing
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                ' This snapshot of the amount is taken only after a successful load.
                crOLDAmount = Amount
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The steps run in a fixed order: prepare the row, copy the properties into it, save, re-read
    ''' it into the properties, and then, on Update only, validate and post the dispatch vouchers.
    ''' The record is saved before the voucher steps run, and a False from those steps does not undo
    ''' that save here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim cAmount As Decimal
        Try
            Dim dRef As New dChequesRecdClgHouse
            ' Both operands are evaluated. An object that has no loaded table, or any Insert, gets
            ' a fresh row. An Update after a loader call writes over the row that was loaded.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                Dim newrow As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(newrow)
                cAmount = Amount
            End If
            ' The properties are copied in only now, so any changes made after loading are the
            ' ones that get saved.
            FillRs()
            ' The data layer receives the whole DataTable, and its Boolean result becomes this
            ' method's result unless a later step sets it to False.
            InsertUpdateRecord = dRef.InsertUpdateRecord(rsMain)
            dRef = Nothing
            If InsertUpdateRecord Then
                ' This re-reads row 0 so that the properties match what was just saved.
                FillProperties()

                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then

                End If
                If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                    ' With ToGenerateGLEntries set, this path first checks that every listed branch
                    ' has an HO account, then posts the vouchers.
                    If BranchWiseDataDispatched = 1 And ToGenerateGLEntries And BranchDataListForGLEntries <> "" Then
                        ' The city code passed here is the one just saved. If any listed branch
                        ' fails the check, no voucher is posted, and the reasons are appended to
                        ' ErrorStr.
                        If checkValidityForGLVchDuringDispatch(mvarCityCode, BranchDataListForGLEntries) = False Then
                            InsertUpdateRecord = False
                            Exit Function
                        End If
                        If GenerateGLVchsWhenIwClgDispToBranches = False Then
                            InsertUpdateRecord = False
                            Exit Function
                        End If
                    ElseIf BranchWiseDataDispatched = 1 And BranchDataListForGLEntries <> "" Then
                        ' This path is reached when ToGenerateGLEntries is False.
                        ' GenerateGLVchsWhenIwClgDispToBranches then finds no clearing GL account,
                        ' so it only updates each branch's status and returns True.
                        If GenerateGLVchsWhenIwClgDispToBranches = False Then
                            InsertUpdateRecord = False
                            Exit Function
                        End If
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This loads the record for a city, date, clearing type and branch. It succeeds only when the
    ''' record exists and bInwardClearingFile also lists rows for its AutoID. If the second check
    ''' fails, rsMain and the properties are already filled even though the method returns False.
    ''' </summary>
    Public Function GetRecordByCity_Tp_Dt(ByVal intCityCode As Short, ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal lgBranchId As Integer) As Boolean
        Try
            Dim dRef As New dChequesRecdClgHouse
            rsMain = dRef.GetRecordByCity_Tp_Dt(intCityCode, vrClgDate, intClgTp, lgBranchId)

            If rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found for the selected criteria" & "|"
                Exit Function
            End If
            FillProperties()

            Dim dRefIW As New bInwardClearingFile
            ' Both failures set the same message, so the caller cannot tell from ErrorStr which
            ' check failed.
            If dRefIW.GetList(AutoID).Rows.Count <= 0 Then
                ErrorStr = "Record not found for the selected criteria" & "|"
                Exit Function
            End If
            GetRecordByCity_Tp_Dt = True
            crOLDAmount = Amount
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCity_Tp_Dt", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The method starts as True and turns False only when the branch and its city are both found,
    ''' the branch is not the city's nodal branch, and the city's InwardClgByServiceBr is 1. For
    ''' example, branch 12 in a city with nodal branch 5 and the flag set to 1 is refused with
    ''' Msg0281. An unknown branch or an unknown city passes.
    ''' </summary>
    Public Function IsValidForOperations(ByVal lgServiceBr As Integer) As Boolean
        Dim rsTmp As bCities
        Dim rsBranches As bBranchMaster
        IsValidForOperations = True
        Try
            rsTmp = New bCities
            rsBranches = New bBranchMaster
            If rsBranches.GetRecord(lgServiceBr) Then
                If rsTmp.GetRecord(rsBranches.CityCode) AndAlso lgServiceBr <> rsTmp.NodalBranchCode AndAlso rsTmp.InwardClgByServiceBr = 1 Then
                    IsValidForOperations = False
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0281")
                    Exit Function
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForOperations", gModuleName)
        Finally
            rsTmp = Nothing
            rsBranches = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This posts a pair of vouchers for the full Amount: a credit to the city's RBIClgGLAc and a
    ''' debit to its HOClearingGLAc. The operator and node passed in are stamped as both entry and
    ''' authorisation. The same bDailyTransactions object is reused, with only TrnAuto, AcNo and
    ''' CrDr changed between the two inserts.
    ''' </summary>
    Private Function GenerateChequesRecdEntries(ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        Dim rsCities As bCities
        Dim RBIClgGLAc As Double
        Dim HOClgGLAc As Double
        Dim dRef As bDailyTransactions
        Dim lgEntryDate As Object
        Try
            dRef = New bDailyTransactions
            rsCities = New bCities
            ' Vouchers are dated with the entry branch's working date, not the system clock, and
            ' that date is used for both TrnDate and ChequeDate.
            lgEntryDate = FetchWorkingDate(EntryBranchCode)
            If CType(rsCities, bCities).GetRecord(CityCode) Then
                RBIClgGLAc = rsCities.RBIClgGLAc
                HOClgGLAc = rsCities.HOClearingGLAc
                ' Both accounts must be positive. If either is 0 or missing, nothing is posted and
                ' VoucherGenMsg is left as it was.
                If RBIClgGLAc > 0 And HOClgGLAc > 0 Then
                    With dRef
                        .AcNo = RBIClgGLAc
                        .BranchCode = EntryBranchCode
                        .CrDr = EnumClass.TransactionNatureEnum.Credit
                        .Amount = Amount
                        .TrnType = 3
                        .TrnDate = lgEntryDate
                        .Particulars = "Cheques Recd From Clg House"
                        .ChequeDate = lgEntryDate
                        .SystemGenerated = 1
                        .Authorised = 1
                        .EntryNode = lgEntryNode
                        .Supervisor = lgOpr
                        .OperatorID = lgOpr
                        .AuthorisationNode = lgEntryNode
                        .AuthorisationTime = Now
                        .VoucherType = 1021
                        .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingModule
                        .TrnProcessType = 5          ' AutoTrn
                        Call .InsertUpdateRecord()
                        ' The credit voucher's TrnAuto is read before it is reset on the next
                        ' line, so the message can name it.
                        VoucherGenMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0282"), RBIClgGLAc, Amount, .TrnAuto) + "|"
                        .TrnAuto = 0
                        .AcNo = HOClgGLAc
                        .CrDr = EnumClass.TransactionNatureEnum.Debit
                        .InsertUpdateRecord()
                        VoucherGenMsg = VoucherGenMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0283"), HOClgGLAc, Amount, .TrnAuto)
                    End With
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateChequesRecdEntries", gModuleName)
        Finally
            dRef = Nothing
            rsCities = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This only delegates. The three ByRef strings are filled by the data layer and returned to
    ''' the caller.
    ''' </summary>
    Public Function GetListForSendingToBranches(ByVal intCityCode As Short, ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal lgBranchId As Integer, ByRef sRtnMainEntry As String, ByRef sRtnBankEntries As String, ByRef sRtnBranchEntries As String) As Boolean
        Try
            Dim dRef As New dChequesRecdClgHouse
            GetListForSendingToBranches = dRef.GetListForSendingToBranches(intCityCode, vrClgDate, intClgTp, lgBranchId, sRtnMainEntry, sRtnBankEntries, sRtnBranchEntries)
            dRef = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSendingToBranches", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' For each segment of BranchDataListForGLEntries, this credits the city's HOClearingGLAc and
    ''' debits IndBrClgGLAcForServBr for that branch's amount, stamped with NodeID and SendOpr. Each
    ''' pair of vouchers raises two NotifyEventMsg events. It returns True unless an exception is
    ''' thrown, even when the accounts are missing and nothing is posted.
    ''' </summary>
    Private Function GenerateGLEntryForSendToBranches() As Boolean
        Dim lgBranchDisplay() As String
        Dim lgServiceBrAmount() As String
        Dim bankGLAc As Double, srcGLAc As Double
        Dim lgTotalCheqs As Short, lgServiceBr As Short, lgServiceBrGL As Integer
        Dim rsCities As bCities
        Dim lgAmount As Decimal
        Dim dRef As bDailyTransactions
        Dim lgEntryDate As Object

        Try
            dRef = New bDailyTransactions
            rsCities = New bCities
            GenerateGLEntryForSendToBranches = True
            lgEntryDate = FetchWorkingDate(EntryBranchCode)
            If CType(rsCities, bCities).GetRecord(CityCode) Then
                bankGLAc = rsCities.IndBrClgGLAcForServBr
                srcGLAc = rsCities.HOClearingGLAc
                If bankGLAc > 0 And srcGLAc > 0 Then
                    lgBranchDisplay = Split(BranchDataListForGLEntries, "|")
                    ' The trailing "|" leaves an empty last segment, which UBound - 1 skips. The
                    ' loop variable is a Short.
                    For lgServiceBr = 0 To UBound(lgBranchDisplay) - 1
                        lgServiceBrAmount = Split(lgBranchDisplay(lgServiceBr), "^")
                        ' The fields are converted implicitly, not with Val. A non-numeric field,
                        ' or a cheque count above the Short range, therefore throws, and the
                        ' exception is wrapped by the Catch.
                        lgTotalCheqs = lgServiceBrAmount(0)
                        lgAmount = lgServiceBrAmount(1)
                        lgServiceBrGL = lgServiceBrAmount(2)
                        With dRef
                            .TrnAuto = 0
                            .AcNo = srcGLAc
                            .BranchCode = EntryBranchCode
                            .CrDr = EnumClass.TransactionNatureEnum.Credit
                            .Amount = lgAmount
                            .TrnType = 3
                            .TrnDate = lgEntryDate
                            ' The branch id in this text comes from the third field of the
                            ' segment.
                            .Particulars = "I/w GL Voucher For Branch:" & lgServiceBrGL & ",Tot Cheqs:" & lgTotalCheqs
                            .ChequeDate = lgEntryDate
                            .SystemGenerated = 1
                            .Authorised = 1
                            .EntryNode = NodeID
                            .OperatorID = SendOpr
                            .Supervisor = SendOpr
                            .AuthorisationNode = NodeID
                            .AuthorisationTime = Now
                            .VoucherType = 1023
                            .VoucherTakenFrom = EnumClass.ModuleTypesEnum.ClearingModule
                            Call .InsertUpdateRecord()
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0284"), srcGLAc, .TrnAuto, lgServiceBrGL))
                            .TrnAuto = 0
                            .AcNo = bankGLAc
                            .BranchCode = EntryBranchCode
                            .CrDr = EnumClass.TransactionNatureEnum.Debit
                            .InsertUpdateRecord()
                            RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0285"), bankGLAc, .TrnAuto, lgServiceBrGL))
                        End With
                    Next
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateGLEntryForSendToBranches", gModuleName)
        Finally
            dRef = Nothing
            rsCities = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This only delegates to the data layer and returns its result.
    ''' </summary>
    Public Function MarkAsDespToBrn(ByVal pBranchId As Integer, ByVal pCityCode As Short, ByVal pClgDate As Object, ByVal pClgType As Short, ByVal pSendOpr As Integer) As Boolean
        Try
            Dim dRef As New dChequesRecdClgHouse
            MarkAsDespToBrn = dRef.MarkAsDespToBrn(pBranchId, pCityCode, pClgDate, pClgType, pSendOpr)
            dRef = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsDespToBrn", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same pattern as GetRecord, but it looks the record up by city, date, type
    ''' and branch. On no match it overwrites ErrorStr with Msg0286 and returns False.
    ''' </summary>
    Public Function GetAlreadySendRecord(ByVal intCityCode As Short, ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal lgBranchId As Integer) As Boolean
        Try
            Dim dRef As New dChequesRecdClgHouse
            rsMain = dRef.GetAlreadySendRecord(intCityCode, vrClgDate, intClgTp, lgBranchId)

            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0286") & "|"
                Exit Function
            End If
            FillProperties()
            GetAlreadySendRecord = True
            crOLDAmount = Amount
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlreadySendRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' On no match it returns False without setting ErrorStr. Unlike the other loaders, it does not
    ''' refresh crOLDAmount.
    ''' </summary>
    Public Function GetRecordByDate_Type_FileName(ByVal pBranchId As Integer, ByVal pClgDate As Object, ByVal pClgType As Short, ByVal pMICRFileName As String) As Boolean
        Try
            Dim dRef As New dChequesRecdClgHouse
            rsMain = dRef.GetRecordByDate_Type_FileName(pBranchId, pClgDate, pClgType, pMICRFileName)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByDate_Type_FileName = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDate_Type_FileName", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' This posts one main voucher for the full mvarAmount to the city's ClearingGLAc. It then
    ''' posts one voucher per branch segment to that branch's HO account, and all branch vouchers
    ''' share the main voucher's ScrollID. The status update for each branch runs even when no
    ''' clearing GL account exists, so dispatch is recorded without vouchers. MessageDisplay
    ''' collects a line for each voucher posted.
    ''' </summary>
    Private Function GenerateGLVchsWhenIwClgDispToBranches() As Boolean
        Dim MaxTrnAuto As Integer
        Dim rsClgBranches As New dInwardClearingFile
        Dim rsBranches As bBranchHOAccounts
        Dim dRef As bDailyTransactions
        Dim rsCities As bCities
        Dim lgEntryDate As Object
        Dim strBranchListArr() As Object
        Dim strBranchIdArr() As Object, HOAccNo As Double, lgBranchId As Integer, lgDispBranchId As Short, lgTotalCheqs As Short
        Dim vchAmount As Decimal
        Dim BankingGLAccount As Double
        Try
            GenerateGLVchsWhenIwClgDispToBranches = False
            dRef = New bDailyTransactions
            rsCities = New bCities
            rsBranches = New bBranchHOAccounts

            If ToGenerateGLEntries Then
                ' The city code used here is the field mvarCityCode, set by the last load or the
                ' caller, not a parameter.
                If CType(rsCities, bCities).GetRecord(mvarCityCode) Then
                    BankingGLAccount = rsCities.ClearingGLAc
                End If
            End If
            rsCities = Nothing

            ' This overwrites any value set during validation, so CheckGLAcNo always reflects this
            ' run.
            If BankingGLAccount = 0 Then
                CheckGLAcNo = False
            Else
                CheckGLAcNo = True
            End If

            MessageDisplay = ""
            ' All vouchers in this run share the entry branch's working date.
            lgEntryDate = FetchWorkingDate(mvarEntryBranchCode)
            strBranchListArr = Split(BranchDataListForGLEntries, "|")

            ' Write out main entry
            If CheckGLAcNo Then
                With dRef
                    .InitTrn()
                    .BranchCode = mvarEntryBranchCode
                    .AcNo = BankingGLAccount
                    .TrnDate = lgEntryDate
                    .AcType = gAccountType(BankingGLAccount)
                    .TrnType = 3
                    .CrDr = 3
                    .Amount = mvarAmount
                    .Particulars = "Inward Clg Entry,Clg Type:" & mvarClgType & ",Total Chqs:" & mvarNoofCheques
                    .EntryNode = DispNodeId
                    .OperatorID = DispOperator
                    .AuthorisationNode = DispNodeId
                    .Supervisor = DispOperator
                    .Authorised = 1
                    .Status = 0
                    .TrnProcessType = EnumClass.TransProcessEnum.AutoTransfer
                    .VoucherType = EnumClass.VoucherTypesEnum.CashReceiptVoucher
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.InwardClearingModule
                    .SystemGenerated = 1
                    GenerateGLVchsWhenIwClgDispToBranches = .InsertUpdateRecord()
                    If GenerateGLVchsWhenIwClgDispToBranches Then
                        ' This captures the scroll of the main voucher so each branch voucher can
                        ' be linked to it. If the main insert fails, MaxTrnAuto stays 0.
                        MaxTrnAuto = .ScrollID
                        MessageDisplay = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0287"), .TrnAuto, Compatibility.VB6.Format(mvarAmount, "0.00")) & "|"
                    End If
                End With
            End If
            ' Write out service branch entries
            For lgDispBranchId = 0 To UBound(strBranchListArr) - 1
                strBranchIdArr = Split(strBranchListArr(lgDispBranchId), "^")
                ' Val turns a non-numeric field into 0 instead of throwing. For "12^4500.50^7^31"
                ' it gives 12 cheques, 4500.5 and branch 7, and the status update receives 31.
                lgTotalCheqs = Val(strBranchIdArr(0))
                vchAmount = Val(strBranchIdArr(1))
                lgBranchId = Val(strBranchIdArr(2))

                'update status of received data
                rsClgBranches.UpdateStatusBranchWiseDataGeneration(AutoID, Val(strBranchIdArr(3)))

                ' HOAccNo is not reset for each branch. When no record is found, it keeps the
                ' previous branch's number, or 0 for the first branch. When ToGenerateGLEntries is
                ' set, checkValidityForGLVchDuringDispatch has already rejected such branches.
                If rsBranches.GetRecord(lgBranchId) Then
                    HOAccNo = rsBranches.HOAccountNumber
                End If
                If CheckGLAcNo Then
                    With dRef
                        .TrnAuto = 0
                        .BranchCode = mvarEntryBranchCode
                        .AcNo = HOAccNo
                        .TrnDate = lgEntryDate
                        .AcType = gAccountType(HOAccNo)
                        .TrnType = 3
                        .CrDr = 6
                        .Amount = vchAmount
                        .Particulars = "Inward Clg Entry Disp To Branch# " & lgBranchId & " ,Clg Type:" & mvarClgType & ",Total Chqs:" & lgTotalCheqs
                        ' This links the branch voucher to the main voucher's scroll.
                        .ScrollID = MaxTrnAuto
                        .EntryNode = DispNodeId
                        .OperatorID = DispOperator
                        .AuthorisationNode = DispNodeId
                        .Supervisor = DispOperator
                        .Authorised = 1
                        .Status = 0
                        .TrnProcessType = EnumClass.TransProcessEnum.AutoTransfer
                        .VoucherType = EnumClass.VoucherTypesEnum.CashReceiptVoucher
                        .VoucherTakenFrom = EnumClass.ModuleTypesEnum.InwardClearingModule
                        .SystemGenerated = 1
                        GenerateGLVchsWhenIwClgDispToBranches = .InsertUpdateRecord()
                        If GenerateGLVchsWhenIwClgDispToBranches Then
                            MessageDisplay = MessageDisplay & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0288"), lgBranchId, .TrnAuto, Compatibility.VB6.Format(vchAmount, "0.00")) & "|"
                        End If

                    End With
                End If
            Next lgDispBranchId
            ' With no clearing GL account, the run counts as success even though it posted no
            ' vouchers.
            If CheckGLAcNo = False Then
                GenerateGLVchsWhenIwClgDispToBranches = True
            End If
            ' The closing scroll line is added only when at least one voucher message was
            ' produced.
            If MessageDisplay <> "" Then
                MessageDisplay = MessageDisplay & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0289"), MaxTrnAuto)
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateGLVchsWhenIwClgDispToBranches", gModuleName)
        Finally
            dRef = Nothing
            rsCities = Nothing
            rsBranches = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This checks every branch in the list before any voucher is posted. It returns True at once,
    ''' with CheckGLAcNo False, when the city has no ClearingGLAc or ToGenerateGLEntries is False.
    ''' Otherwise it goes through every branch and does not stop at the first failure, so ErrorStr
    ''' gathers all of the problems.
    ''' </summary>
    Public Function checkValidityForGLVchDuringDispatch(ByVal pCityCode As Short, ByVal pBranchDataList As String) As Boolean
        Dim lgBranchDisplay() As String
        Dim lgServiceBrAmount() As String
        Dim rsCities As bCities
        Dim bankGLAc As Double
        Dim BranchHOGLAcNo As Double
        Dim lgServiceBr As Short
        Dim lgBranchId As Integer
        Dim rsBranches As bBranchHOAccounts
        Try
            checkValidityForGLVchDuringDispatch = True
            rsCities = New bCities
            rsBranches = New bBranchHOAccounts

            If ToGenerateGLEntries Then
                If CType(rsCities, bCities).GetRecord(pCityCode) Then
                    bankGLAc = rsCities.ClearingGLAc
                End If
            End If

            ' A zero account here means the vouchers will be skipped later, so there is nothing to
            ' validate.
            If bankGLAc = 0 Then
                CheckGLAcNo = False
                checkValidityForGLVchDuringDispatch = True
                Exit Function
            Else
                CheckGLAcNo = True
            End If

            rsCities = Nothing

            lgBranchDisplay = Split(pBranchDataList, "|")
            For lgServiceBr = 0 To UBound(lgBranchDisplay) - 1
                lgServiceBrAmount = Split(lgBranchDisplay(lgServiceBr), "^")
                ' Only the branch id field is read, and Val turns a malformed id into 0.
                lgBranchId = Val(lgServiceBrAmount(2))

                ' The two failures give different messages. Msg0291 names a branch whose HO
                ' account is 0. Msg0292 means no HO account record was found at all.
                If rsBranches.GetRecord(lgBranchId) Then
                    BranchHOGLAcNo = rsBranches.HOAccountNumber
                    If BranchHOGLAcNo = 0 Then
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0291"), lgBranchId) & "|"
                        checkValidityForGLVchDuringDispatch = False
                    End If
                Else
                    checkValidityForGLVchDuringDispatch = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0292") & "|"
                End If
            Next lgServiceBr
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "checkValidityForGLVchDuringDispatch", gModuleName)
        Finally
            rsCities = Nothing
            rsBranches = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This is not loaded from or saved to the table. GenerateGLEntryForSendToBranches uses it as
    ''' the voucher entry and authorisation node.
    ''' </summary>
    Public Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarNodeID = Value
        End Set
    End Property
    ''' <summary>
    ''' This key is set only from the table or by the caller. FillRs does not store it.
    ''' </summary>
    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            ' Syntax: X.AutoID = 5
            mvarAuto = Value
        End Set
    End Property
    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            ' Syntax: X.CityCode = 5
            mvarCityCode = Value
        End Set
    End Property
    ''' <summary>
    ''' This can return DBNull.Value after a load from a null column.
    ''' </summary>
    Public Property ClgDate() As Object
        Get
            ClgDate = mvarClgDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            ' Syntax: X.ClgDate = 5
            mvarClgDate = Value
        End Set
    End Property
    Public Property ClgType() As Short
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            ' Syntax: X.ClgType = 5
            mvarClgType = Value
        End Set
    End Property
    Public Property NoOfCheques() As Integer
        Get
            NoOfCheques = mvarNoofCheques
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.

            mvarNoofCheques = Value
        End Set
    End Property
    ''' <summary>
    ''' An amount of 0 is saved as DBNull by FillRs.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            'used when assigning a value to the property, on the left side of an assignment.

            mvarAmount = Value
        End Set
    End Property
    Public Property EntryBranchCode() As Integer
        Get
            EntryBranchCode = mvarEntryBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryBranchCode = Value
        End Set
    End Property
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.

            mvarOperator = Value
        End Set
    End Property
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.

            mvarSupervisor = Value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.

            mvarAuthorised = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.

            mvarStatus = Value
        End Set
    End Property
    Public Property Send() As Short
        Get
            'Syntax: Debug.Print X.Send
            Send = mvarSend
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Send = 5
            mvarSend = Value
        End Set
    End Property
    ''' <summary>
    ''' This is stored through its field in FillRs, where 0 becomes DBNull.
    ''' GenerateGLEntryForSendToBranches stamps it as both the operator and the supervisor.
    ''' </summary>
    Public Property SendOpr() As Integer
        Get
            'Syntax: Debug.Print X.SendOpr
            SendOpr = mvarSendOpr
        End Get
        Set(ByVal Value As Integer)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.SendOpr = 5
            mvarSendOpr = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty name and a null column map to each other in FillProperties and FillRs.
    ''' </summary>
    Public Property MICRFileName() As String
        Get
            'Syntax: Debug.Print X.MICRFileName
            MICRFileName = mvarMICRFileName
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.MICRFileName = 5
            mvarMICRFileName = Value
        End Set
    End Property
    Public Property BankWiseEntryGenerated() As Short
        Get
            'Syntax: Debug.Print X.BankWiseEntryGenerated
            BankWiseEntryGenerated = mvarBankWiseEntryGenerated
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BankWiseEntryGenerated = 5
            mvarBankWiseEntryGenerated = Value
        End Set
    End Property
    Public Property BranchWiseEntryGenerated() As Short
        Get
            'Syntax: Debug.Print X.BranchWiseEntryGenerated
            BranchWiseEntryGenerated = mvarBranchWiseEntryGenerated
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchWiseEntryGenerated = 5
            mvarBranchWiseEntryGenerated = Value
        End Set
    End Property
    ''' <summary>
    ''' A value of 1 at save time, on Update, starts the dispatch voucher path in
    ''' InsertUpdateRecord.
    ''' </summary>
    Public Property BranchWiseDataDispatched() As Short
        Get
            'Syntax: Debug.Print X.BranchWiseDataDispatched
            BranchWiseDataDispatched = mvarBranchWiseDataDispatched
        End Get
        Set(ByVal Value As Short)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.BranchWiseDataDispatched = 5
            mvarBranchWiseDataDispatched = Value
        End Set
    End Property
    Public Property FileWithHdrFtr() As Short
        Get
            FileWithHdrFtr = mvarFileWithHdrFtr
        End Get
        Set(ByVal Value As Short)
            mvarFileWithHdrFtr = Value
        End Set
    End Property
    Public Property FileWithFiller() As Short
        Get
            FileWithFiller = mvarFileWithFiller
        End Get
        Set(ByVal Value As Short)
            mvarFileWithFiller = Value
        End Set
    End Property


    ''' <summary>
    ''' Callers can read this after checkValidityForGLVchDuringDispatch to learn whether vouchers
    ''' will be posted or only branch statuses updated.
    ''' </summary>
    Public Property CheckGLAcNo() As Boolean
        Get
            CheckGLAcNo = mvarCheckGLAcNo
        End Get
        Set(ByVal value As Boolean)
            mvarCheckGLAcNo = value
        End Set
    End Property
End Class
