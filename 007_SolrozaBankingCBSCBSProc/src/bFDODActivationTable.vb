' Loads, edits and saves one overdraft-against-deposit activation row through the
' dFDODActivationTable data object, and also passes through its batch-number and authorisation
' lookups. GetRecord fills rsMain from the data layer and copies row 0 into the property fields
' with FillProperties, turning nulls into 0 or an empty string. InsertUpdateRecord runs the other
' way: FillRs writes the properties back into row 0, turning most zeros and empty strings into
' DBNull, and then hands the table to the data layer. In update mode a successful GetRecord must
' come first, because rsMain is the only state shared across calls.
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bFDODActivationTable
    Inherits BusinessCommon

    ''' <summary>
    ''' Holds one overdraft-against-deposit activation record, keyed by batch and serial number.
    ''' Every property is a plain copy of one column of the first row in rsMain. Every data-access
    ''' failure is rethrown through LANVOVEXError with the method name and this module name.
    ''' </summary>
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bFDODActivationTable"
    ''' <summary>
    ''' Backing fields for the properties below; FillProperties and FillRs read and write them
    ''' through the properties, except Margin, which FillRs reads straight from its field.
    ''' </summary>
    Private mvarBatchID As Integer
    Private mvarSerialNo As Short
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarCustNo As Integer
    Private mvarBankCrLineNo As Short
    Private mvarFDODInd As Short
    Private mvarDepAcno As Double
    Private mvarDepositNo As Short
    Private mvarDepAmount As Decimal
    Private mvarIntRate As Decimal
    Private mvarActivateAmt As Decimal
    Private mvarIntTypeInd As Short
    Private mvarFDODIntRate As Decimal
    Private mvarLimitNature As Short
    Private mvarLienFreezeCode As Short
    Private mvarRemarks As String
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarSecurityCode As Integer
    ''' <summary>
    ''' Declared with no type, so this field and LimitEffectiveDate hold Object and keep whatever
    ''' GetDateFromDB returns.
    ''' </summary>
    Private mvarActivationDate
    Private mvarMargin As Decimal
    Private mvarLimitEffectiveDate

    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only row 0
    ''' is ever read or written, and GetRecord replaces the whole table with the one the data layer
    ''' returns.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property BatchID() As Integer
        Get
            BatchID = mvarBatchID
        End Get
        Set(ByVal value As Integer)
            mvarBatchID = value
        End Set
    End Property

    Public Property SerialNo() As Short
        Get
            SerialNo = mvarSerialNo
        End Get
        Set(ByVal value As Short)
            mvarSerialNo = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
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

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
        End Set
    End Property

    Public Property BankCrLineNo() As Short
        Get
            BankCrLineNo = mvarBankCrLineNo
        End Get
        Set(ByVal value As Short)
            mvarBankCrLineNo = value
        End Set
    End Property

    Public Property FDODInd() As Short
        Get
            FDODInd = mvarFDODInd
        End Get
        Set(ByVal value As Short)
            mvarFDODInd = value
        End Set
    End Property

    Public Property DepAcno() As Double
        Get
            DepAcno = mvarDepAcno
        End Get
        Set(ByVal value As Double)
            mvarDepAcno = value
        End Set
    End Property

    Public Property DepositNo() As Short
        Get
            DepositNo = mvarDepositNo
        End Get
        Set(ByVal value As Short)
            mvarDepositNo = value
        End Set
    End Property

    Public Property DepAmount() As Decimal
        Get
            DepAmount = mvarDepAmount
        End Get
        Set(ByVal value As Decimal)
            mvarDepAmount = value
        End Set
    End Property

    Public Property IntRate() As Decimal
        Get
            IntRate = mvarIntRate
        End Get
        Set(ByVal value As Decimal)
            mvarIntRate = value
        End Set
    End Property

    Public Property ActivateAmt() As Decimal
        Get
            ActivateAmt = mvarActivateAmt
        End Get
        Set(ByVal value As Decimal)
            mvarActivateAmt = value
        End Set
    End Property

    Public Property IntTypeInd() As Short
        Get
            IntTypeInd = mvarIntTypeInd
        End Get
        Set(ByVal value As Short)
            mvarIntTypeInd = value
        End Set
    End Property

    Public Property FDODIntRate() As Decimal
        Get
            FDODIntRate = mvarFDODIntRate
        End Get
        Set(ByVal value As Decimal)
            mvarFDODIntRate = value
        End Set
    End Property

    Public Property LimitNature() As Short
        Get
            LimitNature = mvarLimitNature
        End Get
        Set(ByVal value As Short)
            mvarLimitNature = value
        End Set
    End Property

    Public Property LienFreezeCode() As Short
        Get
            LienFreezeCode = mvarLienFreezeCode
        End Get
        Set(ByVal value As Short)
            mvarLienFreezeCode = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column in both FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property SecurityCode() As Integer
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal value As Integer)
            mvarSecurityCode = value
        End Set
    End Property

    Public Property ActivationDate()
        Get
            ActivationDate = mvarActivationDate
        End Get
        Set(ByVal value)
            mvarActivationDate = value
        End Set
    End Property

    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal value As Decimal)
            mvarMargin = value
        End Set
    End Property

    Public Property LimitEffectiveDate()
        Get
            LimitEffectiveDate = mvarLimitEffectiveDate
        End Get
        Set(ByVal value)
            mvarLimitEffectiveDate = value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to hold at least one row; with none, Rows(0) throws and the error is rethrown
    ''' as below, which is why GetRecord checks the row count first.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                ' IIf evaluates both branches, but reading a DBNull item does not throw, so only
                ' the chosen value is converted on assignment; for example a null DepAmount yields
                ' the Integer 0, which becomes 0D in the Decimal property.
                BatchID = IIf(IsDBNull(.Rows(0).Item("BatchId")) = True, 0, .Rows(0).Item("BatchId"))
                SerialNo = IIf(IsDBNull(.Rows(0).Item("SerialNo")) = True, 0, .Rows(0).Item("SerialNo"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")) = True, 0, .Rows(0).Item("Acno"))
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")) = True, 0, .Rows(0).Item("CustNo"))
                BankCrLineNo = IIf(IsDBNull(.Rows(0).Item("BankCrLineNo")) = True, 0, .Rows(0).Item("BankCrLineNo"))
                FDODInd = IIf(IsDBNull(.Rows(0).Item("FDODInd")) = True, 0, .Rows(0).Item("FDODInd"))
                DepAcno = IIf(IsDBNull(.Rows(0).Item("DepAcno")) = True, 0, .Rows(0).Item("DepAcno"))
                DepositNo = IIf(IsDBNull(.Rows(0).Item("DepositNo")) = True, 0, .Rows(0).Item("DepositNo"))
                DepAmount = IIf(IsDBNull(.Rows(0).Item("DepAmount")), 0, .Rows(0).Item("DepAmount"))
                IntRate = IIf(IsDBNull(.Rows(0).Item("IntRate")), 0, .Rows(0).Item("IntRate"))
                ActivateAmt = IIf(IsDBNull(.Rows(0).Item("ActivateAmt")), 0, .Rows(0).Item("ActivateAmt"))
                IntTypeInd = IIf(IsDBNull(.Rows(0).Item("IntTypeInd")), 0, .Rows(0).Item("IntTypeInd"))
                FDODIntRate = IIf(IsDBNull(.Rows(0).Item("FDODIntRate")), 0, .Rows(0).Item("FDODIntRate"))
                LimitNature = IIf(IsDBNull(.Rows(0).Item("LimitNature")) = True, 0, .Rows(0).Item("LimitNature"))
                LienFreezeCode = IIf(IsDBNull(.Rows(0).Item("LienFreezeCode")) = True, 0, .Rows(0).Item("LienFreezeCode"))
                ' A null Remarks becomes an empty string rather than Nothing, matching the
                ' empty-string test in FillRs.
                Remarks = IIf(IsDBNull(.Rows(0).Item("Remarks")) = True, "", .Rows(0).Item("Remarks"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")) = True, 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")) = True, 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")) = True, 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")) = True, 0, .Rows(0).Item("Status"))
                SecurityCode = IIf(IsDBNull(.Rows(0).Item("SecurityCode")) = True, 0, .Rows(0).Item("SecurityCode"))
                ' Both dates go through GetDateFromDB instead of the IsDBNull pattern, so null
                ' handling for them is left to that helper.
                ActivationDate = GetDateFromDB(.Rows(0).Item("ActivationDate"))
                Margin = IIf(IsDBNull(.Rows(0).Item("Margin")) = True, 0, .Rows(0).Item("Margin"))
                LimitEffectiveDate = GetDateFromDB(.Rows(0).Item("LimitEffectiveDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain; the row must already exist, either loaded by
    ''' GetRecord or added by InsertUpdateRecord in insert mode.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain

                ' A zero key or amount is stored as DBNull, which mirrors FillProperties: a null
                ' CustNo reads as 0 and is written back as null. A column that really holds 0 is
                ' also written back as null.
                .Rows(0).Item("BatchId") = IIf(BatchID = 0, DBNull.Value, BatchID)
                ' SerialNo, IntRate, IntTypeInd, FDODIntRate, Authorised, Status and Margin are
                ' written as they are, so for these columns a zero is saved as 0 and never as
                ' null.
                .Rows(0).Item("SerialNo") = SerialNo
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0).Item("BankCrLineNo") = IIf(BankCrLineNo = 0, DBNull.Value, BankCrLineNo)
                .Rows(0).Item("FDODInd") = IIf(FDODInd = 0, DBNull.Value, FDODInd)
                .Rows(0).Item("DepAcno") = IIf(DepAcno = 0, DBNull.Value, DepAcno)
                .Rows(0).Item("DepositNo") = IIf(DepositNo = 0, DBNull.Value, DepositNo)
                .Rows(0).Item("DepAmount") = IIf(DepAmount = 0, DBNull.Value, DepAmount)
                .Rows(0).Item("IntRate") = IntRate
                .Rows(0).Item("ActivateAmt") = IIf(ActivateAmt = 0, DBNull.Value, ActivateAmt)
                .Rows(0).Item("IntTypeInd") = IntTypeInd
                .Rows(0).Item("FDODIntRate") = FDODIntRate
                .Rows(0).Item("LimitNature") = IIf(LimitNature = 0, DBNull.Value, LimitNature)
                .Rows(0).Item("LienFreezeCode") = IIf(LienFreezeCode = 0, DBNull.Value, LienFreezeCode)
                ' In VB a Nothing string compares equal to "", so both an unset and an empty
                ' Remarks are saved as DBNull.
                .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("SecurityCode") = IIf(SecurityCode = 0, DBNull.Value, SecurityCode)
                .Rows(0).Item("Margin") = mvarMargin
                .Rows(0).Item("ActivationDate") = GetDateForDB(ActivationDate)
                .Rows(0).Item("LimitEffectiveDate") = GetDateForDB(LimitEffectiveDate)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row for this batch and serial;
    ''' otherwise it returns False and the properties keep their earlier values, although rsMain has
    ''' still been replaced by the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal lgBatchId As Integer, ByVal intSerialNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim dataObj As dFDODActivationTable

        Try
            dataObj = New dFDODActivationTable
            rsMain = dataObj.GetRecord(lgBatchId, intSerialNo, "", Nothing)
            ' The row count converts to Boolean, so any nonzero count counts as a hit.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If

            dataObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dataObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's result. In update mode rsMain must already hold the row from an
    ''' earlier GetRecord, since FillRs writes to Rows(0) and no row is added here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dataObj As dFDODActivationTable

        Try
            dataObj = New dFDODActivationTable
            ' For an insert the table is rebuilt by loading key 0/0, so rsMain carries the columns
            ' returned by the data layer and FillRs can then fill them by name.
            If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, 0)
            End If

            ' Only insert mode appends a fresh row, which FillRs then fills through Rows(0).
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)

            FillRs()

            ' The whole table, with row 0 now filled from the properties, is handed to the data
            ' layer in a single call.
            InsertUpdateRecord = dataObj.InsertUpdateRecord(rsMain)

            dataObj = Nothing

            ' On success the properties are read back from row 0 of rsMain as it stands after the
            ' data layer returns; on failure they are left as the caller set them.
            If InsertUpdateRecord Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dataObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the data layer and returns its value unchanged; rsMain and the properties are
    ''' not touched.
    ''' </summary>
    Public Function GetNextBatchNo() As Integer
        Dim dataObj As dFDODActivationTable

        Try
            dataObj = New dFDODActivationTable
            GetNextBatchNo = dataObj.GetNextBatchNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchNo", g_modName)
        Finally
            dataObj = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the data layer's table directly, leaving rsMain and the properties unchanged;
    ''' mWorkingDate is passed through as an Object with no conversion here.
    ''' </summary>
    Public Function GetRecordForAuthorisation(ByVal lgBatchId As Integer, ByVal intSerialNo As Short, ByVal mWorkingDate As Object) As DataTable
        Dim dataObj As dFDODActivationTable

        Try
            dataObj = New dFDODActivationTable
            GetRecordForAuthorisation = dataObj.GetRecordForAuthorisation(lgBatchId, intSerialNo, mWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dataObj = Nothing
        End Try
    End Function

End Class
