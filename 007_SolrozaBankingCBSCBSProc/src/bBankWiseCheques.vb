' Keeps one bank-wise cheque summary record (clearing city, date and type, bank, cheque count,
' amount, operator and send fields) in properties backed by the single-row DataTable rsMain, which
' is loaded and saved through dBankWiseCheques. GetRecord fills rsMain and copies row 0 into the
' properties with FillProperties. InsertUpdateRecord copies the properties back with FillRs, hands
' the table to the data layer, then reloads the properties. MarkEntriesOver runs this pair once
' for each row of a "|" and "^" delimited details string, so rsMain and the properties carry over
' from one row to the next. The remaining methods pass straight to the data layer, check a branch
' against its city's nodal branch, or post a pair of GL entries.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bBankWiseCheques

    Inherits BusinessCommon

    ''' <summary>
    ''' Every catch block in this class passes this name to LANVOVEXError, so wrapped errors
    ''' identify this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBankWiseCheques"

    Private mvarAuto As Integer
    Private mvarEntryBranchCode As Integer
    Private mvarCityCode As Short
    ''' <summary>
    ''' Kept as Object so it can hold DBNull.Value when the column is null; FillRs writes it back
    ''' unchanged.
    ''' </summary>
    Private mvarClgDate As Object
    Private mvarClgType As Short
    Private mvarBankCode As Integer
    Private mvarNoofCheques As Integer
    Private mvarAmount As Decimal
    Private mvarOperator1 As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Public VoucherGenMsg As String
    Public ErrorStr As String
    Private mvarSend As Short
    Private mvarSendOpr As Integer
    Public IsDataFromFile As Boolean
    Public TotalFileAmount As Decimal
    ''' <summary>
    ''' Set only in MarkEntriesOver when IsDataFromFile is true, as the summed entered amounts minus
    ''' TotalFileAmount; for example entries of 1500 against a file total of 1200 give 300.
    ''' </summary>
    Dim crDiffAmt As Decimal

    Private mvarNodeID As Integer

    ''' <summary>
    ''' FillProperties and FillRs read and write only Rows(0), so this table must hold at least one
    ''' row before either runs.
    ''' </summary>
    Private rsMain As DataTable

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

    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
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
    Public Property Operator1() As Integer

        Get
            Operator1 = mvarOperator1
        End Get
        Set(ByVal Value As Integer)
            mvarOperator1 = Value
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
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Send() As Short
        Get
            Send = mvarSend
        End Get
        Set(ByVal Value As Short)
            mvarSend = Value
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
    Public Property NodeID() As Integer
        Get
            NodeID = mvarNodeID
        End Get
        Set(ByVal Value As Integer)
            mvarNodeID = Value
        End Set
    End Property

    Private Sub FillProperties()

        Dim rsTmp As DataTable

        Try
            rsTmp = rsMain
            ' A null column becomes 0, or DBNull for ClgDate; the value is converted implicitly to
            ' the property's type on assignment.
            Auto = IIf(IsDBNull(rsTmp.Rows(0).Item("Auto")), 0, rsTmp.Rows(0).Item("Auto"))
            EntryBranchCode = IIf(IsDBNull(rsTmp.Rows(0).Item("EntryBranchCode")), 0, rsTmp.Rows(0).Item("EntryBranchCode"))
            CityCode = IIf(IsDBNull(rsTmp.Rows(0).Item("CityCode")), 0, rsTmp.Rows(0).Item("CityCode"))
            ClgDate = IIf(IsDBNull(rsTmp.Rows(0).Item("ClgDate")), DBNull.Value, rsTmp.Rows(0).Item("ClgDate"))
            ClgType = IIf(IsDBNull(rsTmp.Rows(0).Item("ClgType")), 0, rsTmp.Rows(0).Item("ClgType"))
            BankCode = IIf(IsDBNull(rsTmp.Rows(0).Item("BankCode")), 0, rsTmp.Rows(0).Item("BankCode"))
            NoOfCheques = IIf(IsDBNull(rsTmp.Rows(0).Item("NoofCheques")), 0, rsTmp.Rows(0).Item("NoofCheques"))
            Amount = IIf(IsDBNull(rsTmp.Rows(0).Item("Amount")), 0, rsTmp.Rows(0).Item("Amount"))
            Operator1 = IIf(IsDBNull(rsTmp.Rows(0).Item("Operator")), 0, rsTmp.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rsTmp.Rows(0).Item("Supervisor")), 0, rsTmp.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rsTmp.Rows(0).Item("Authorised")), 0, rsTmp.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rsTmp.Rows(0).Item("Status")), 0, rsTmp.Rows(0).Item("Status"))
            Send = IIf(IsDBNull(rsTmp.Rows(0).Item("Send")), 0, rsTmp.Rows(0).Item("Send"))
            SendOpr = IIf(IsDBNull(rsTmp.Rows(0).Item("SendOpr")), 0, rsTmp.Rows(0).Item("SendOpr"))
            rsTmp = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", gModuleName)
        End Try

    End Sub

    Private Sub FillRs()

        Dim rsTmp As DataTable

        Try
            rsTmp = rsMain
            rsTmp.Rows(0).Item("EntryBranchCode") = EntryBranchCode
            ' The reverse of FillProperties: a zero property is stored as DBNull, so zero and null
            ' load back the same way. Authorised, Status, Send and EntryBranchCode are written as
            ' they stand, and Auto is never written, so the row keeps the key it was loaded with.
            rsTmp.Rows(0).Item("CityCode") = IIf(CityCode = 0, DBNull.Value, CityCode)
            rsTmp.Rows(0).Item("ClgDate") = ClgDate
            rsTmp.Rows(0).Item("ClgType") = IIf(ClgType = 0, DBNull.Value, ClgType)
            rsTmp.Rows(0).Item("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
            rsTmp.Rows(0).Item("NoofCheques") = IIf(NoOfCheques = 0, DBNull.Value, NoOfCheques)
            rsTmp.Rows(0).Item("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            rsTmp.Rows(0).Item("Operator") = IIf(Operator1 = 0, DBNull.Value, Operator1)
            rsTmp.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            rsTmp.Rows(0).Item("Authorised") = Authorised
            rsTmp.Rows(0).Item("Status") = Status
            rsTmp.Rows(0).Item("Send") = Send
            rsTmp.Rows(0).Item("SendOpr") = IIf(SendOpr = 0, DBNull.Value, SendOpr)
            rsTmp = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns a row; otherwise it returns False and leaves
    ''' the properties untouched, although rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean


        Dim objData As dBankWiseCheques

        Try

            objData = New dBankWiseCheques
            rsMain = objData.GetRecord(lgAuto)

            ' A nonzero row count converts to True.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If

            objData = Nothing


        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", gModuleName)
        End Try


    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objDB As dBankWiseCheques
        Dim rsRow As DataRow
        Try

            objDB = New dBankWiseCheques

            ' For an insert, or when nothing was loaded yet, GetRecord(0) replaces rsMain with the
            ' data layer's table for key 0 to get its columns, and a blank row is added. FillRs
            ' then writes into the first row of that table.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
            End If

            FillRs()
            InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
            objDB = Nothing

            ' After a successful save, row 0 is copied back into the properties, so whatever the
            ' data layer left in the row, including Auto, becomes the current values.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
        End Try

    End Function
    Public Function GetListByCity_Dt_Tp(ByVal lgServiceBr As Integer, ByVal intCityCode As Short, ByVal intClgTp As Short, ByVal vrClgDate As Object) As DataTable
        Try
            Dim objDB As New dBankWiseCheques

            ' CDate throws if vrClgDate cannot be read as a date; the error is wrapped like any
            ' other.
            GetListByCity_Dt_Tp = objDB.GetListByCity_Dt_Tp(lgServiceBr, intCityCode, intClgTp, CDate(vrClgDate))
            objDB = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListByCity_Dt_Tp", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Starts True and becomes False only when both the branch and its city are found and the
    ''' branch is not that city's nodal branch. A missing branch or city leaves it True.
    ''' </summary>
    Public Function IsValidForOperations(ByVal lgServiceBr As Integer) As Boolean
        Try
            IsValidForOperations = True
            Dim objCity As New bCities
            Dim objBranch As New bBranchMaster

            If objBranch.GetRecord(lgServiceBr) Then
                If objCity.GetRecord(objBranch.CityCode) Then
                    If lgServiceBr <> objCity.NodalBranchCode Then
                        IsValidForOperations = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0036")
                    End If
                End If
            End If

            objCity = Nothing
            objBranch = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "IsValidForOperations", gModuleName)
        End Try
    End Function
    Public Function MarkEntriesOver(ByVal strDetails As String, ByVal lgServiceBr As Integer, ByVal intCityCode As Short, _
     ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean
        'Appending enetries done in details for that combination

        Dim retval As Boolean
        Dim objML As New dInwardClearingFile

        Dim arrRow, arrCol As String()
        Dim i As Short
        Dim objClg As bChequesRecdClgHouse

        Dim totalAmount As Decimal
        Dim OriginalAmount As Decimal
        Dim AppendData As Boolean
        Try
            ' An empty details string fails at once with message Msg0037, followed by a "|"
            ' separator.
            If strDetails = "" Then
                MarkEntriesOver = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0037") & "|"
                Exit Function
            End If

            objClg = New bChequesRecdClgHouse

            ' objClg.AutoID is passed to UpdateStatusBankWise for every row below, whether or not
            ' this lookup found a record.
            If objClg.GetRecordByCity_Tp_Dt(intCityCode, vrClgDate, intClgTp, lgServiceBr) Then
                OriginalAmount = objClg.Amount
            End If

            arrRow = Split(strDetails, "|") 'Details on formeach row sepearted by |
            ' The loop stops one short of the last element, so the string is expected to end with
            ' "|". For example, "0^12^3^1500|45^7^2^800|" splits into three parts, the last one
            ' empty, and two rows are processed. A string with no "|" processes no rows and
            ' returns False.
            For i = 0 To UBound(arrRow) - 1
                AppendData = False

                ' Column 0 is an existing record key, 1 the bank code, 2 the cheque count and 3
                ' the amount.
                arrCol = Split(arrRow(i), "^") 'Details in each row sepearted by ^

                ' A positive key that loads a record is updated in place. Otherwise the row is
                ' inserted, and fields this loop does not set (Operator1, Supervisor, Status, Send
                ' and so on) keep the values left by the previous row.
                If Val(arrCol(0)) > 0 Then
                    retval = GetRecord(Val(arrCol(0)))
                    If retval = True Then
                        AppendData = True
                    End If

                End If

                BankCode = Val(arrCol(1))
                NoOfCheques = Val(arrCol(2))
                Amount = Val(arrCol(3))
                ' Sums every row's amount for the file comparison below.
                totalAmount += Val(arrCol(3))

                EntryBranchCode = lgServiceBr
                CityCode = intCityCode
                ClgDate = vrClgDate
                ClgType = intClgTp

                If AppendData Then
                    ' In update mode rsMain already holds the row loaded by GetRecord above, so
                    ' FillRs writes into that record.
                    retval = InsertUpdateRecord((DataUpdateEnum.Update))
                Else
                    retval = InsertUpdateRecord((DataUpdateEnum.Insert))
                End If
                ' Runs for every row, whatever the save returned.
                objML.UpdateStatusBankWise(objClg.AutoID, BankCode)

            Next
            ' Only the last row's save result decides the return value.
            If retval Then
                MarkEntriesOver = True
                If IsDataFromFile Then
                    ' Positive when the entered rows exceed the file total, negative when they
                    ' fall short.
                    crDiffAmt = totalAmount - TotalFileAmount

                    If crDiffAmt Then
                    End If
                End If
            End If

            objClg = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "MarkEntriesOver", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Takes its arguments in the order city, date, type, branch, which differs from
    ''' GetListByCity_Dt_Tp, and passes the date on without CDate.
    ''' </summary>
    Public Function DeleteRecords(ByVal intCity As Short, ByVal vrClgDate As Object, _
                                   ByVal intClgTp As Short, ByVal lgServiceBr As Integer) As Boolean

        Try
            Dim objDB As New dBankWiseCheques
            DeleteRecords = objDB.DeleteRecords(intCity, vrClgDate, intClgTp, lgServiceBr)
            objDB = Nothing

        Catch exc As Exception
            Throw LANVOVEXError(exc, "DeleteRecords", gModuleName)
        End Try


    End Function

    ''' <summary>
    ''' Posts two equal and opposite transfer entries between the city's clearing suspense GL and
    ''' its HO clearing GL for crTrnAmount, and builds VoucherGenMsg from the record numbers they
    ''' receive.
    ''' </summary>
    Private Function GenerateGLEntry_FileProcess(ByVal crTrnAmount As Decimal, ByVal intCityCode As Short, _
          ByVal lgServiceBr As Integer) As Boolean
        Dim objTxn As bDailyTransactions
        Dim GLAc1, GLAc2 As Double
        Dim objCity As bCities
        Dim WorkingDate As Object
        Dim retVal As Boolean
        Try
            objTxn = New bDailyTransactions()
            objCity = New bCities
            retVal = True
            WorkingDate = FetchWorkingDate(lgServiceBr)
            If objCity.GetRecord(intCityCode) Then
                GLAc1 = objCity.ClgSuspenseGLAc
                GLAc2 = objCity.HOClearingGLAc

                ' If either GL account is zero or less, nothing is posted, yet the function still
                ' returns True.
                If GLAc1 > 0 And GLAc2 > 0 Then
                    With objTxn
                        .AcNo = GLAc1
                        .BranchCode = lgServiceBr
                        ' The sign sets the direction: for -250 the suspense GL is debited 250 and
                        ' the HO GL credited 250; for +250 it is the reverse.
                        If crTrnAmount < 0 Then
                            .CrDr = TransactionNatureEnum.Debit
                        Else
                            .CrDr = TransactionNatureEnum.Credit
                        End If
                        .Amount = Math.Abs(crTrnAmount)
                        .TrnType = TransactionModeEnum.tmTransfer
                        .TrnDate = WorkingDate
                        .OperatorID = Operator1
                        .Particulars = "Bank-wise diff entry"
                        .ChequeDate = WorkingDate
                        .SystemGenerated = 1
                        .EntryNode = NodeID
                        .TrnProcessType = TransProcessEnum.ClearingTransaction
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        VoucherGenMsg = "Diff Voucher Generated,Acno:" & GLAc1 & " Trans Rec#:" & .TrnAuto & ",Trans Amount:" & CStr(Math.Abs(crTrnAmount)) & "||"
                        ' The same transaction object is reused for the second posting, so TrnAuto
                        ' is reset while amount, dates, particulars and node carry over from the
                        ' first.
                        .TrnAuto = 0
                        .AcNo = GLAc2

                        If crTrnAmount < 0 Then
                            .CrDr = TransactionNatureEnum.Credit
                        Else
                            .CrDr = TransactionNatureEnum.Debit
                        End If
                        .TrnProcessType = TransProcessEnum.ClearingTransaction
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                        VoucherGenMsg = VoucherGenMsg & "Diff Voucher Generated,Acno:" & GLAc2 & " Trans Rec#:" & .TrnAuto & _
                        "|,Trans Amount:" & CStr(Math.Abs(crTrnAmount))


                    End With
                End If
            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GenerateGLEntry_FileProcess", gModuleName)
        End Try
        ' retVal is never set to False, so the function returns True whenever no exception is
        ' raised.
        Return retVal
    End Function
    Public Function MarkAsDespToBrn(ByVal pBranchId As Integer, ByVal pCityCode As Short, ByVal pClgDate As Object, _
                                    ByVal pClgType As Short, ByVal pSendOpr As Integer) As Boolean
        Try
            Dim objData As New dBankWiseCheques
            ' CDate throws if pClgDate cannot be read as a date; the data layer's result is
            ' returned as is.
            MarkAsDespToBrn = objData.MarkAsDespToBrn(pBranchId, pCityCode, CDate(pClgDate), pClgType, pSendOpr)
            objData = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "MarkAsDespToBrn", gModuleName)
        End Try
    End Function

End Class
