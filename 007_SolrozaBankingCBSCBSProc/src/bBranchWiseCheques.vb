' Business object that holds one branch-wise cheque record as properties and moves it to and from
' a dBranchWiseCheques data object through the shared DataTable rsMain. Loader methods replace
' rsMain and copy its row 0 into the properties with FillProperties. InsertUpdateRecord copies the
' properties back into row 0 with FillRs and hands the table to the data layer. MarkEntriesOver
' drives that cycle once per entry of a delimited string, reusing this instance, so any property
' an entry does not set carries over from the previous load or entry. Every failure is rethrown
' wrapped by LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bBranchWiseCheques
    Inherits BusinessCommon
    ''' <summary>
    ''' This name is passed with the method name to LANVOVEXError when wrapping exceptions.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchWiseCheques"


    ''' <summary>
    ''' Backing fields for the public properties; FillProperties and FillRs map them one-to-one to
    ''' columns of rsMain's row 0.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarEntryBranchCode As Integer
    Private mvarCityCode As Short
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Object rather than Date so that a null clearing date can be held as DBNull.Value, which
    ''' FillProperties assigns and FillRs writes back unchanged.
    ''' </summary>
    Private mvarClgDate As Object
    Private mvarClgType As Short
    Private mvarNoofCheques As Integer
    Private mvarAmount As Decimal
    Private mvarSendToBranch As Short
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Set to a resource message terminated by "|" when validation fails; it is never cleared on
    ''' success, so callers should reset it before a call.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Filled by GenerateGLEntries_FileProcess with one "|"-separated note per voucher posted.
    ''' </summary>
    Public VoucherGenMsg As String
    Private mvarSendOpr As Integer
    Private mvarRecdByBranch As Short
    ''' <summary>
    ''' When True, MarkEntriesOver compares TotalFileAmount with the sum of the entry amounts it
    ''' processed.
    ''' </summary>
    Public IsDataFromFile As Boolean
    Public TotalFileAmount As Decimal
    Private crDiffAmt As Decimal
    Private mvarNodeID As Integer
    Private mvarGeneratedFileName As String
    Private mvarFileWithHdrFtr As Short
    Private mvarFileWithFiller As Short
    Private mvarClgAuto As Integer
    ''' <summary>
    ''' Current record table; row 0 is the record the properties mirror, and FillRs and
    ''' FillProperties both assume that row exists.
    ''' </summary>
    Private rsMain As DataTable

    Public Event NotifyMessage(ByRef strEventMsg As String)

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property CityCode() As Short
        Get
            CityCode = mvarCityCode
        End Get
        Set(ByVal Value As Short)
            mvarCityCode = Value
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
    Public Property ClgDate() As Object
        Get
            ClgDate = mvarClgDate
        End Get
        Set(ByVal Value As Object)
            mvarClgDate = Value
        End Set
    End Property
    Public Property ClgType() As Short
        Get
            ClgType = mvarClgType
        End Get
        Set(ByVal Value As Short)
            mvarClgType = Value
        End Set
    End Property
    Public Property NoOfCheques() As Integer
        Get
            NoOfCheques = mvarNoofCheques
        End Get
        Set(ByVal Value As Integer)
            mvarNoofCheques = Value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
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
    Public Property SendToBranch() As Short
        Get
            SendToBranch = mvarSendToBranch
        End Get
        Set(ByVal Value As Short)
            mvarSendToBranch = Value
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
    Public Property Operator1() As Integer
        Get
            Operator1 = mvarOperator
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
    Public Property SendOpr() As Integer
        Get
            SendOpr = mvarSendOpr
        End Get
        Set(ByVal Value As Integer)
            mvarSendOpr = Value
        End Set
    End Property
    Public Property RecdByBranch() As Short
        Get
            RecdByBranch = mvarRecdByBranch
        End Get
        Set(ByVal Value As Short)
            mvarRecdByBranch = Value
        End Set
    End Property
    Public Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarNodeID = Value
        End Set
    End Property
    Public Property GeneratedFileName() As String
        Get
            GeneratedFileName = mvarGeneratedFileName
        End Get
        Set(ByVal Value As String)
            mvarGeneratedFileName = Value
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
    Public Property ClgAuto() As Integer
        Get
            ClgAuto = mvarClgAuto
        End Get
        Set(ByVal Value As Integer)
            mvarClgAuto = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, mapping DBNull to 0, to "" for
    ''' GeneratedFileName, and to DBNull.Value for ClgDate. It throws, wrapped, if rsMain is Nothing
    ''' or has no rows. The properties are typed, but IIf returns Object, so each assignment depends
    ''' on the implicit conversion allowed by Option Strict Off.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTemp As DataTable
        Try
            rsTemp = rsMain
            ' IIf evaluates both branches, which is harmless here because reading a column that
            ' holds DBNull does not throw.
            Auto = IIf(IsDBNull(rsTemp.Rows(0).Item("Auto")), 0, rsTemp.Rows(0).Item("Auto"))
            EntryBranchCode = IIf(IsDBNull(rsTemp.Rows(0).Item("EntryBranchCode")), 0, rsTemp.Rows(0).Item("EntryBranchCode"))
            CityCode = IIf(IsDBNull(rsTemp.Rows(0).Item("CityCode")), 0, rsTemp.Rows(0).Item("CityCode"))
            BranchCode = IIf(IsDBNull(rsTemp.Rows(0).Item("BranchCode")), 0, rsTemp.Rows(0).Item("BranchCode"))
            ClgDate = IIf(IsDBNull(rsTemp.Rows(0).Item("ClgDate")), DBNull.Value, rsTemp.Rows(0).Item("ClgDate"))
            ClgType = IIf(IsDBNull(rsTemp.Rows(0).Item("ClgType")), 0, rsTemp.Rows(0).Item("ClgType"))
            NoOfCheques = IIf(IsDBNull(rsTemp.Rows(0).Item("NoofCheques")), 0, rsTemp.Rows(0).Item("NoofCheques"))
            Amount = IIf(IsDBNull(rsTemp.Rows(0).Item("Amount")), 0, rsTemp.Rows(0).Item("Amount"))
            SendToBranch = IIf(IsDBNull(rsTemp.Rows(0).Item("SendToBranch")), 0, rsTemp.Rows(0).Item("SendToBranch"))
            Operator1 = IIf(IsDBNull(rsTemp.Rows(0).Item("Operator")), 0, rsTemp.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsTemp.Rows(0).Item("Supervisor")), 0, rsTemp.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsTemp.Rows(0).Item("Authorised")), 0, rsTemp.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rsTemp.Rows(0).Item("Status")), 0, rsTemp.Rows(0).Item("Status"))
            SendOpr = IIf(IsDBNull(rsTemp.Rows(0).Item("SendOpr")), 0, rsTemp.Rows(0).Item("SendOpr"))
            RecdByBranch = IIf(IsDBNull(rsTemp.Rows(0).Item("RecdByBranch")), 0, rsTemp.Rows(0).Item("RecdByBranch"))
            GeneratedFileName = IIf(IsDBNull(rsTemp.Rows(0).Item("GeneratedFileName")), "", rsTemp.Rows(0).Item("GeneratedFileName"))
            FileWithHdrFtr = IIf(IsDBNull(rsTemp.Rows(0).Item("FileWithHdrFtr")), 0, rsTemp.Rows(0).Item("FileWithHdrFtr"))
            FileWithFiller = IIf(IsDBNull(rsTemp.Rows(0).Item("FileWithFiller")), 0, rsTemp.Rows(0).Item("FileWithFiller"))
            ClgAuto = IIf(IsDBNull(rsTemp.Rows(0).Item("ClgAuto")), 0, rsTemp.Rows(0).Item("ClgAuto"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        Finally
            rsTemp = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of FillProperties, writing the properties into row 0 of rsMain. Most numeric columns
    ''' are written as DBNull when the property is 0, so 0 and null round-trip to each other: Amount
    ''' 0 is stored as null and read back as 0. EntryBranchCode, SendToBranch, Authorised, Status,
    ''' RecdByBranch and the two file flags are written as-is, so 0 is stored as 0. The Auto column
    ''' is never written here.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain

                .Rows(0).Item("EntryBranchCode") = EntryBranchCode
                .Rows(0).Item("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("ClgDate") = ClgDate
                .Rows(0).Item("ClgType") = IIf(ClgType = 0, DBNull.Value, ClgType)
                .Rows(0).Item("NoofCheques") = IIf(NoOfCheques = 0, DBNull.Value, NoOfCheques)
                .Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0).Item("SendToBranch") = SendToBranch
                .Rows(0).Item("Operator") = IIf(Operator1 = 0, DBNull.Value, Operator1)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("SendOpr") = IIf(SendOpr = 0, DBNull.Value, SendOpr)
                .Rows(0).Item("RecdByBranch") = RecdByBranch
                .Rows(0).Item("GeneratedFileName") = GeneratedFileName
                ' Writes the backing fields directly; they hold the same values as the
                ' FileWithHdrFtr and FileWithFiller properties.
                .Rows(0).Item("FileWithHdrFtr") = mvarFileWithHdrFtr
                .Rows(0).Item("FileWithFiller") = mvarFileWithFiller
                .Rows(0).Item("ClgAuto") = IIf(ClgAuto = 0, DBNull.Value, ClgAuto)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True and refreshes the properties only when the lookup yields at least one row. On
    ''' no match it returns False and leaves the properties unchanged. rsMain is still replaced by
    ''' the empty table, so an Update save that follows will fail when FillRs reaches row 0.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Int32) As Boolean
        Dim dBranchWiseCheques As dBranchWiseCheques
        Try
            dBranchWiseCheques = New dBranchWiseCheques
            rsMain = dBranchWiseCheques.GetRecord(lgAuto, "")
            If rsMain.Rows.Count = 0 Then Exit Function Else FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inserting starts a fresh table; updating reuses the table from the last load, so an Update
    ''' must follow a successful load of the same record. UpdateMode is passed ByRef but is only
    ''' read.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim dBranchWiseCheques As dBranchWiseCheques
        Dim blnSuccess As Boolean
        Dim dr As DataRow

        Try
            dBranchWiseCheques = New dBranchWiseCheques
            ' Or evaluates both operands, which is harmless here since neither has side effects.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Replaces rsMain with the data layer's table for key 0, giving NewRow its column
                ' layout. The added row becomes row 0, which FillRs writes, only when that table
                ' comes back empty. If the lookup found a row, FillProperties would also overwrite
                ' the caller's properties.
                GetRecord(0)

                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            blnSuccess = dBranchWiseCheques.InsertUpdateRecord(rsMain)
            dBranchWiseCheques = Nothing
            ' On success the properties are reloaded from row 0, so they reflect whatever the data
            ' layer left in the row after saving.
            If blnSuccess = True Then FillProperties()
            InsertUpdateRecord = blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through list query for a service branch, city, clearing type and clearing date.
    ''' </summary>
    Public Function GetListByCity_Dt_Tp(ByVal lgServiceBr As Integer, ByVal intCityCode As Short, ByVal intClgTp As Short, ByVal vrClgDate As Object) As DataTable
        Dim dBranchWiseCheques As dBranchWiseCheques
        Try
            dBranchWiseCheques = New dBranchWiseCheques
            GetListByCity_Dt_Tp = dBranchWiseCheques.GetListByCity_Dt_Tp(lgServiceBr, intCityCode, intClgTp, vrClgDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False with message Msg0114 only when both the branch and its city are found and the
    ''' branch is not that city's nodal branch. For example, branch 12 in a city whose
    ''' NodalBranchCode is 10 fails. If either lookup finds nothing, the result stays True.
    ''' </summary>
    Public Function IsValidForOperations(ByVal lgServiceBr As Integer) As Boolean
        Dim blnTemp As Boolean = True

        Dim objBrn As bBranchMaster
        Dim objCities As bCities
        Try
            objCities = New bCities
            objBrn = New bBranchMaster
            'Check If the user having access to this Center
            If objBrn.GetRecord(lgServiceBr) Then
                If objCities.GetRecord(objBrn.CityCode) Then
                    If lgServiceBr <> objCities.NodalBranchCode Then
                        blnTemp = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0114") & "|"
                    End If
                End If
            End If
            IsValidForOperations = blnTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidForOperations", gModuleName)
        Finally
            objCities = Nothing
            objBrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves one branch-wise record per entry in strDetails and returns True only if the last
    ''' entry's save succeeded, because blnTemp is overwritten on each pass. It returns False with
    ''' Msg0115 when strDetails is empty or no clearing-house record matches the city, date, type
    ''' and branch.
    ''' </summary>
    Public Function MarkEntriesOver(ByVal strDetails As String, ByVal lgServiceBr As Integer, ByVal intCityCode As Short, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean

        Dim blnTemp As Boolean, blnExist As Boolean
        Dim intCntr As Integer
        Dim dblDiffTrnAmount As Decimal
        Dim crDiffAmt As Decimal
        Dim vntTrnArr As Object, vntTempArr As Object
        Dim objInwClgFile As New dInwardClearingFile
        Dim objClg As bChequesRecdClgHouse
        Dim intFileWithHdrFtr As Short, intFileWithFiller As Short


        Try

            If strDetails = "" Then
                MarkEntriesOver = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0115") & "|"
                Exit Function
            End If

            '----------------Check if the record has Defined in ClirngMaster
            objClg = New bChequesRecdClgHouse
            ' objClg must stay loaded, because its AutoID is passed to UpdateStatusBranchWise for
            ' every entry below.
            If Not objClg.GetRecordByCity_Tp_Dt(intCityCode, vrClgDate, intClgTp, lgServiceBr) Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0115") & "|"
                Exit Function
            End If
            ' The file flags are taken from this instance before the loop, because each GetRecord
            ' inside the loop overwrites them through FillProperties; they are restored on every
            ' pass.
            intFileWithFiller = FileWithFiller
            intFileWithHdrFtr = FileWithHdrFtr
            '----------------Check if Already Entry is Made for this City
            vntTrnArr = Split(strDetails, "|")
            For intCntr = 0 To UBound(vntTrnArr) - 1
                blnExist = False
                vntTempArr = Split(vntTrnArr(intCntr), "^")
                ' A positive Auto is looked up; if it is not found, or is 0, the entry is inserted
                ' as a new record.
                If Val(vntTempArr(0)) > 0 Then
                    blnTemp = Me.GetRecord(Val(vntTempArr(0)))
                    If blnTemp Then
                        blnExist = True
                    End If
                End If

                FileWithFiller = intFileWithFiller
                FileWithHdrFtr = intFileWithHdrFtr
                ' Only the fields below are set from the entry. Operator1, Supervisor, Authorised,
                ' SendToBranch, SendOpr, RecdByBranch and GeneratedFileName keep the values from
                ' the last load or the previous entry.
                BranchCode = Val(vntTempArr(1))
                NoOfCheques = Val(vntTempArr(2))
                Amount = Val(vntTempArr(3))
                ' Running total of entry amounts for the file comparison after the loop; for
                ' example, entries of 1500 and 250 give 1750.
                dblDiffTrnAmount = dblDiffTrnAmount + Val(vntTempArr(3))
                ClgAuto = Val(vntTempArr(5))
                Status = 0
                EntryBranchCode = lgServiceBr
                CityCode = Val(vntTempArr(6))
                ClgDate = vrClgDate
                ClgType = intClgTp
                If blnExist Then
                    blnTemp = InsertUpdateRecord(DataUpdateEnum.Update)
                Else
                    blnTemp = InsertUpdateRecord(DataUpdateEnum.Insert)
                End If

                ' Called for every entry whether or not its save succeeded.
                objInwClgFile.UpdateStatusBranchWise(objClg.AutoID, Val(vntTempArr(4)))
            Next
            If blnTemp Then
                MarkEntriesOver = True
                If IsDataFromFile = True Then 'Check The Amount From File with Amount Entered
                    ' This local shadows the class field of the same name. The Boolean converts to
                    ' Decimal as -1 when the file total and the entered total differ, and 0 when
                    ' they match; for example, 1750 against 1750 gives 0.
                    crDiffAmt = Not (TotalFileAmount = dblDiffTrnAmount)
                    If crDiffAmt Then
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkEntriesOver", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Pass-through delete; note that the parameter order here (city, date, type, branch) differs
    ''' from GetListByCity_Dt_Tp.
    ''' </summary>
    Public Function DeleteRecords(ByVal intCity As Short, ByVal vrClgDate As Object, ByVal intClgTp As Short, ByVal lgServiceBr As Integer) As Boolean
        Dim dBranchWiseCheques As dBranchWiseCheques
        Try
            dBranchWiseCheques = New dBranchWiseCheques
            DeleteRecords = dBranchWiseCheques.DeleteRecords(intCity, vrClgDate, intClgTp, lgServiceBr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecords", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts two opposite ledger entries for crTrnAmount, one to the city's clearing suspense
    ''' account and one to its HO clearing account. A negative amount makes the suspense entry a
    ''' Receipt and the clearing entry a Payment, and a positive amount reverses both. For example,
    ''' -250 posts a suspense Receipt of 250 and a clearing Payment of 250. Nothing is posted if the
    ''' city is not found or either account is 0, yet the result is still True.
    ''' </summary>
    Private Function GenerateGLEntries_FileProcess(ByVal crTrnAmount As Decimal, ByVal intCityCode As Short, ByVal lgServiceBr As Integer) As Boolean

        Dim objTrn As bDailyTransactions
        Dim objCities As bCities

        Dim dblSusAcno As Double, dblClgAcno As Double, blnSuccess As Boolean
        Dim vrWDate As Object

        Try
            objTrn = New bDailyTransactions
            objCities = New bCities
            blnSuccess = True
            ' The branch working date is used as both the transaction date and the cheque date of
            ' both postings.
            vrWDate = FetchWorkingDate(lgServiceBr)

            If objCities.GetRecord(intCityCode) Then
                dblSusAcno = objCities.ClgSuspenseGLAc
                dblClgAcno = objCities.HOClearingGLAc
                If dblSusAcno > 0 And dblClgAcno > 0 Then
                    With objTrn
                        .AcNo = dblSusAcno
                        .BranchCode = lgServiceBr
                        If crTrnAmount < 0 Then
                            .CrDr = TransactionNatureEnum.Receipt
                        Else
                            .CrDr = TransactionNatureEnum.Payment
                        End If
                        .Amount = Math.Abs(crTrnAmount)
                        .TrnType = 3
                        .TrnDate = vrWDate
                        .OperatorID = Operator1
                        .Particulars = "Branch-wise diff entry"
                        .ChequeDate = vrWDate
                        .SystemGenerated = 1
                        .TrnProcessType = TransProcessEnum.ClearingTransaction
                        .EntryNode = NodeID
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        ' Reports whatever TrnAuto holds after the first insert.
                        VoucherGenMsg = "Diff Voucher Generated,Acno:" & dblSusAcno & " Trans Rec#:" & .TrnAuto & ",Diff Amount:" & Math.Abs(crTrnAmount) & "|"

                        ' TrnAuto is cleared before the second Insert. Branch, amount, dates,
                        ' operator and the other fields carry over unchanged from the first
                        ' posting, so only the account and the debit/credit direction differ.
                        .TrnAuto = 0
                        .AcNo = dblClgAcno
                        If crTrnAmount < 0 Then
                            .CrDr = TransactionNatureEnum.Payment
                        Else
                            .CrDr = TransactionNatureEnum.Receipt
                        End If
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        VoucherGenMsg = VoucherGenMsg & "Diff Voucher Generated,Acno:" & dblClgAcno & " Trans Rec#:" & .TrnAuto & ",Diff Amount:" & Math.Abs(crTrnAmount)

                    End With
                End If
            End If
            GenerateGLEntries_FileProcess = blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateGLEntries_FileProcess", gModuleName)
        Finally
            objTrn = Nothing
            objCities = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same load pattern as GetRecord, but looks up by branch, city, clearing type and date; on no
    ''' match it returns False and leaves rsMain empty.
    ''' </summary>
    Public Function GetRecordToCheckFile_Before_DataGen(ByVal lgBranchId As Integer, ByVal intCityCd As Short, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean

        Dim dBranchWiseCheques As dBranchWiseCheques
        Try
            dBranchWiseCheques = New dBranchWiseCheques
            rsMain = dBranchWiseCheques.GetRecordToCheckFile_Before_DataGen(lgBranchId, intCityCd, intClgTp, vrClgDate)
            If rsMain.Rows.Count = 0 Then Exit Function Else FillProperties()
            GetRecordToCheckFile_Before_DataGen = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordToCheckFile_Before_DataGen", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same load pattern for the record used when marking cheques as received. An empty result
    ''' leaves rsMain with no rows, so do not save after a False return.
    ''' </summary>
    Public Function GetRecordToMarkRecd(ByVal lgBranchId As Integer, ByVal intCityCd As Short, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean

        Dim dBranchWiseCheques As dBranchWiseCheques
        Try
            dBranchWiseCheques = New dBranchWiseCheques
            rsMain = dBranchWiseCheques.GetRecordToMarkRecd(lgBranchId, intCityCd, intClgTp, vrClgDate)
            If rsMain.Rows.Count = 0 Then Exit Function Else FillProperties()
            GetRecordToMarkRecd = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordToMarkRecd", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the record by Auto, sets RecdByBranch to 1 and saves it as an Update. The result is
    ''' True whenever no exception occurs, whether or not the record existed or the save reported
    ''' success.
    ''' </summary>
    Public Function MarkChequesRecdByBranch(ByVal lgAutoNo As Integer, ByVal intCityCd As Short, ByVal lgOpr As Integer, ByVal lgEntryNode As Integer) As Boolean
        Dim blnSuccess As Boolean = True
        Dim objTrn As bDailyTransactions
        Dim objCities As bCities

        Try
            objTrn = New bDailyTransactions
            objCities = New bCities

            If GetRecord(lgAutoNo) Then
                RecdByBranch = 1
                Me.InsertUpdateRecord(DataUpdateEnum.Update)
            End If
            MarkChequesRecdByBranch = blnSuccess
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkChequesRecdByBranch", gModuleName)
        Finally
            objTrn = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through to the data layer for marking despatch to branches; strCityList defaults to ""
    ''' when omitted.
    ''' </summary>
    Public Function MarkAsDespToBrn(ByVal pServiceBr As Integer, ByVal pBranchesArr As String, ByVal pFileNameArr As String, ByVal pCityCode As Short, ByVal pClgDate As Object, ByVal pClgType As Short, ByVal pSendOpr As Integer, Optional ByVal strCityList As String = "") As Boolean
        Dim dBranchWiseCheques As dBranchWiseCheques
        Try
            dBranchWiseCheques = New dBranchWiseCheques
            MarkAsDespToBrn = dBranchWiseCheques.MarkAsDespToBrn(pServiceBr, pBranchesArr, pFileNameArr, pCityCode, pClgDate, pClgType, pSendOpr, strCityList)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsDespToBrn", gModuleName)
        Finally
            dBranchWiseCheques = Nothing
        End Try
    End Function


End Class
