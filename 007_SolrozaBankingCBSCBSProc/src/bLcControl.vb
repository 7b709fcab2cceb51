' Holds one LC control record for a single currency: the contra asset, contra liability and margin
' GL accounts, the commission and charges PL accounts, and the operator, entry date, status,
' deposit account type, service code and service pattern number. GetRecord loads the row from
' dLcControl into rsMain, and FillProperties copies that row into the properties.
' InsertUpdateRecord goes the other way: FillRs writes the properties into rsMain, and the table
' is handed back to dLcControl to be saved. When an existing row is updated, RecordChanges first
' compares that row with the properties and logs each difference through bChangeHistory. rsMain is
' the state these steps share, and each of them reads or writes only its first row.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class bLcControl
    Inherits BusinessCommon

    ''' <summary>
    ''' LANVOVEXError receives this name with the method name, so rethrown errors show which class and
    ''' method failed.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLcControl"

    ''' <summary>
    ''' Backing fields for the public properties. FillProperties sets them from the first row of
    ''' rsMain, FillRs writes them back, and RecordChanges compares them with the stored values.
    ''' </summary>
    Private mvarCurrency As String
    Private mvarContralAssetGLAcNo As Double
    Private mvarContralAssetGLAcName As String
    Private mvarContraLiabilityGLAcNo As Double
    Private mvarContraLiabilityGLAcName As String
    Private mvarMarginGLAcNo As Double
    Private mvarMarginGLAcName As String
    Private mvarCommissionPLAcNo As Double
    Private mvarCommissionPLAcName As String
    Private mvarChargesPLAcNo As Double
    Private mvarChargesPLAcName As String
    ''' <summary>
    ''' Stored as Decimal while Entry_Operator exposes it as String, so each get and set converts
    ''' implicitly. Setting a non-numeric string fails at conversion, and RecordChanges later rounds
    ''' this value with CInt for the history entries.
    ''' </summary>
    Private mvarOperator As Decimal
    ''' <summary>
    ''' Declared as Object so it can hold System.DBNull.Value, which FillProperties stores when the
    ''' row's EntryDate is not a valid date.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarStatus As Integer
    Private mvarDepAcType As Short
    Private mvarServiceCode As Integer
    Private mvarServicePatternNo As Integer

    ''' <summary>
    ''' Table returned by dLcControl.GetRecord. All reads and writes in this class use only Rows(0).
    ''' It must hold the current row before an update, because RecordChanges reads the old values
    ''' from it.
    ''' </summary>
    Private rsMain As DataTable
    Public mLcControl As bLcControl
    ''' <summary>
    ''' Cleared by IsValid at the start of each call.
    ''' </summary>
    Public ErrorStr As String


    ''' <summary>
    ''' Currency is the key that GetRecord, InsertUpdateRecord and RecordChanges use to find the
    ''' control row.
    ''' </summary>
    Public Property Currency() As String
        Get
            Currency = mvarCurrency
        End Get
        Set(ByVal value As String)
            mvarCurrency = value
        End Set
    End Property

    Public Property ContralAssetGLAcNo() As Double
        Get
            ContralAssetGLAcNo = mvarContralAssetGLAcNo
        End Get
        Set(ByVal value As Double)
            mvarContralAssetGLAcNo = value
        End Set
    End Property

    Public Property ContralAssetGLAcName() As String
        Get
            ContralAssetGLAcName = mvarContralAssetGLAcName
        End Get
        Set(ByVal value As String)
            mvarContralAssetGLAcName = value
        End Set
    End Property

    Public Property ContraLiabilityGLAcNo() As Double
        Get
            ContraLiabilityGLAcNo = mvarContraLiabilityGLAcNo
        End Get
        Set(ByVal value As Double)
            mvarContraLiabilityGLAcNo = value
        End Set
    End Property

    Public Property ContraLiabilityGLAcName() As String
        Get
            ContraLiabilityGLAcName = mvarContraLiabilityGLAcName
        End Get
        Set(ByVal value As String)
            mvarContraLiabilityGLAcName = value
        End Set
    End Property

    Public Property MarginGLAcNo() As Double
        Get
            MarginGLAcNo = mvarMarginGLAcNo
        End Get
        Set(ByVal value As Double)
            mvarMarginGLAcNo = value
        End Set
    End Property

    Public Property MarginGLAcName() As String
        Get
            MarginGLAcName = mvarMarginGLAcName
        End Get
        Set(ByVal value As String)
            mvarMarginGLAcName = value
        End Set
    End Property

    Public Property CommissionPLAcNo() As Double
        Get
            CommissionPLAcNo = mvarCommissionPLAcNo
        End Get
        Set(ByVal value As Double)
            mvarCommissionPLAcNo = value
        End Set
    End Property

    Public Property CommissionPLAcName() As String
        Get
            CommissionPLAcName = mvarCommissionPLAcName
        End Get
        Set(ByVal value As String)
            mvarCommissionPLAcName = value
        End Set
    End Property

    Public Property ChargesPLAcNo() As Double
        Get
            ChargesPLAcNo = mvarChargesPLAcNo
        End Get
        Set(ByVal value As Double)
            mvarChargesPLAcNo = value
        End Set
    End Property

    Public Property ChargesPLAcName() As String
        Get
            ChargesPLAcName = mvarChargesPLAcName
        End Get
        Set(ByVal value As String)
            mvarChargesPLAcName = value
        End Set
    End Property

    ''' <summary>
    ''' Converts between the String passed in and the Decimal field on every access. For example,
    ''' "15" is stored as 15D and read back as "15".
    ''' </summary>
    Public Property Entry_Operator() As String
        Get
            Entry_Operator = mvarOperator
        End Get
        Set(ByVal value As String)
            mvarOperator = value
        End Set
    End Property

    ''' <summary>
    ''' May return System.DBNull.Value rather than a date after FillProperties. FillRs passes it
    ''' through GetDateForDB before storing it.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property DepAcType() As Short
        Get
            DepAcType = mvarDepAcType
        End Get
        Set(ByVal value As Short)
            mvarDepAcType = value
        End Set
    End Property

    Public Property ServiceCode() As Integer
        Get
            ServiceCode = mvarServiceCode
        End Get
        Set(ByVal value As Integer)
            mvarServiceCode = value
        End Set
    End Property

    Public Property ServicePatternNo() As Integer
        Get
            ServicePatternNo = mvarServicePatternNo
        End Get
        Set(ByVal value As Integer)
            mvarServicePatternNo = value
        End Set
    End Property


    ''' <summary>
    ''' Requires rsMain to hold at least one row, otherwise Rows(0) throws. GetRecord calls this
    ''' only after checking that Rows.Count is not zero.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                ' IIf evaluates both branches, so the column is read whether or not it is null.
                ' Null text columns become "" and null numeric columns become 0. For example, a
                ' null MarginGLAcNo makes MarginGLAcNo 0.
                Currency = IIf(IsDBNull(.Rows(0).Item("Currency")), "", .Rows(0).Item("Currency"))
                ContralAssetGLAcNo = IIf(IsDBNull(.Rows(0).Item("ContralAssetGLAcNo")), 0, .Rows(0).Item("ContralAssetGLAcNo"))
                ContralAssetGLAcName = IIf(IsDBNull(.Rows(0).Item("ContralAssetGLAcName")), "", .Rows(0).Item("ContralAssetGLAcName"))
                ContraLiabilityGLAcNo = IIf(IsDBNull(.Rows(0).Item("ContraLiabilityGLAcNo")), 0, .Rows(0).Item("ContraLiabilityGLAcNo"))
                ContraLiabilityGLAcName = IIf(IsDBNull(.Rows(0).Item("ContraLiabilityGLAcName")), "", .Rows(0).Item("ContraLiabilityGLAcName"))
                MarginGLAcNo = IIf(IsDBNull(.Rows(0).Item("MarginGLAcNo")), 0, .Rows(0).Item("MarginGLAcNo"))
                MarginGLAcName = IIf(IsDBNull(.Rows(0).Item("MarginGLAcName")), "", .Rows(0).Item("MarginGLAcName"))
                CommissionPLAcNo = IIf(IsDBNull(.Rows(0).Item("CommissionPLAcNo")), 0, .Rows(0).Item("CommissionPLAcNo"))
                CommissionPLAcName = IIf(IsDBNull(.Rows(0).Item("CommissionPLAcName")), "", .Rows(0).Item("CommissionPLAcName"))
                ChargesPLAcNo = IIf(IsDBNull(.Rows(0).Item("ChargesPLAcNo")), 0, .Rows(0).Item("ChargesPLAcNo"))
                ChargesPLAcName = IIf(IsDBNull(.Rows(0).Item("ChargesPLAcName")), "", .Rows(0).Item("ChargesPLAcName"))

                ' A null Operator becomes 0, which passes through the String property and is
                ' stored as 0D in mvarOperator.
                Entry_Operator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                ' Uses IsDate rather than IsDBNull, so a null or unparsable EntryDate becomes
                ' DBNull.Value instead of being assigned.
                EntryDate = IIf(Not IsDate(.Rows(0).Item("EntryDate")), System.DBNull.Value, .Rows(0).Item("EntryDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                DepAcType = IIf(IsDBNull(.Rows(0).Item("DepAcType")), 0, .Rows(0).Item("DepAcType"))
                ServiceCode = IIf(IsDBNull(.Rows(0).Item("ServiceCode")), 0, .Rows(0).Item("ServiceCode"))
                ServicePatternNo = IIf(IsDBNull(.Rows(0).Item("ServicePatternNo")), 0, .Rows(0).Item("ServicePatternNo"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the currency, the five account numbers, operator, entry date, status, deposit account
    ''' type, service code and service pattern number into Rows(0). InsertUpdateRecord ensures a row
    ''' exists before calling this.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                .Rows(0).Item("Currency") = Currency
                .Rows(0).Item("ContralAssetGLAcNo") = ContralAssetGLAcNo
                .Rows(0).Item("ContraLiabilityGLAcNo") = ContraLiabilityGLAcNo
                .Rows(0).Item("MarginGLAcNo") = MarginGLAcNo
                .Rows(0).Item("CommissionPLAcNo") = CommissionPLAcNo
                .Rows(0).Item("ChargesPLAcNo") = ChargesPLAcNo
                .Rows(0).Item("Operator") = Entry_Operator
                ' The stored value is whatever GetDateForDB returns for EntryDate, which may be
                ' DBNull.Value.
                .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("DepAcType") = DepAcType
                .Rows(0).Item("ServiceCode") = ServiceCode
                .Rows(0).Item("ServicePatternNo") = ServicePatternNo
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub
    Public Function SaveAll() As Boolean


    End Function

    ''' <summary>
    ''' Returns True only when dLcControl finds a row, and only then are the properties refilled.
    ''' When nothing is found, rsMain still becomes the empty table, the properties keep their
    ''' earlier values, and the function returns the default False.
    ''' </summary>
    Public Function GetRecord(ByVal pCurrency As String) As Boolean

        Dim vDCLc As dLcControl

        Try
            vDCLc = New dLcControl
            rsMain = vDCLc.GetRecord(pCurrency, "")

            ' An empty result skips FillProperties, which would otherwise fail on Rows(0).
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            vDCLc = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' In Update mode, the stored row is looked up by Currency. If none exists, the record is
    ''' appended as a new row, just as in any other mode. If one exists, the old and new values are
    ''' logged and the row already in rsMain is overwritten. UpdateMode is not reassigned here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim vIsSuccess As Boolean
        Dim vDCContCharges As dLcControl
        Dim vRs As DataTable, vRow As DataRow

        Try
            vDCContCharges = New dLcControl
            If UpdateMode = DataUpdateEnum.Update Then
                ' This lookup only decides between inserting and updating. The update itself works
                ' on the rsMain already loaded by GetRecord for this currency.
                vRs = vDCContCharges.GetRecord(Currency, "")
                If vRs.Rows.Count = 0 Then
                    ' The lookup has found no rows, so the new row appended here becomes Rows(0),
                    ' which FillRs then fills.
                    rsMain = vDCContCharges.GetRecord(Currency, "")
                    vRow = rsMain.NewRow
                    rsMain.Rows.Add(vRow)
                Else
                    ' Must run before FillRs, because it reads the old values from Rows(0). After
                    ' FillRs that row holds the new values, and no differences would be found.
                    RecordChanges()
                End If
            Else
                ' FillRs writes Rows(0), which is the newly added row when the currency has no
                ' stored row yet.
                rsMain = vDCContCharges.GetRecord(Currency, "")
                vRow = rsMain.NewRow
                rsMain.Rows.Add(vRow)
            End If
            Call FillRs()

            ' The result is whatever dLcControl reports for saving the table, and it is returned
            ' unchanged.
            vIsSuccess = vDCContCharges.InsertUpdateRecord(rsMain)
            vDCContCharges = Nothing
            InsertUpdateRecord = vIsSuccess

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Compares each tracked column in rsMain.Rows(0) with the matching property and makes one
    ''' AddChanges call for every difference. All entries from one call share one history batch
    ''' number, one date and the current operator. Currency, ServiceCode, ServicePatternNo, Operator
    ''' and EntryDate are not compared.
    ''' </summary>
    Private Sub RecordChanges()

        Dim vChanged As Boolean
        Dim vNowDate As Object
        Dim vHistoryRefNo As Integer
        Dim vNumCode As Integer
        Dim vCurrency As bCurrency
        Dim vCH As bChangeHistory
        Dim vEvent As Short

        Dim vOldCommissionPLAcName As String
        Dim vOldContraLiabilityGLAcNo As Double
        Dim vOldCommissionPLAcNo As Double
        Dim vOldContralAssetGLAcName As String
        Dim vOldContralAssetGLAcNo As Double
        Dim vOldMarginGLAcNo As Double
        Dim vOldMarginGLAcName As String
        Dim vOldContraLiabilityGLAcName As String
        Dim vOldChargesPLAcNo As Double
        Dim vOldChargesPLAcName As String
        Dim vOldStatus As Integer
        Dim vOldDepAcType As Short

        Try
            ' Every entry gets this value as its last-but-one argument, converted by Val(CStr(1))
            ' to the Double 1.
            vEvent = 1

            ' The same 9999 is also the first argument of every AddChanges call below.
            vNowDate = FetchWorkingDate(9999)

            'Get curr numcode
            vCurrency = New bCurrency
            ' NumCode is read from the bCurrency record for this control row's currency and is
            ' attached to every history entry.
            vCurrency.GetRecord(mvarCurrency)
            vNumCode = vCurrency.NumCode
            vCurrency = Nothing

            ' A NumCode of 0 is replaced by 1, so entries never carry 0 in that position.
            If vNumCode = 0 Then
                vNumCode = 1
            End If
            'Get next running no for history table
            Dim vbRunningNumbers As New bRunningNumbers
            ' One batch number is drawn for each call, before any comparison, so a number is used
            ' even when no field differs.
            vHistoryRefNo = CInt(vbRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

            With rsMain
                ' Nulls map to 0 or "" just as in FillProperties, so a stored null compared with a
                ' property of 0 counts as unchanged. For example, a null MarginGLAcNo with
                ' MarginGLAcNo = 0 produces no entry.
                vOldContralAssetGLAcNo = IIf(IsDBNull(.Rows(0).Item("ContralAssetGLAcNo")), 0, .Rows(0).Item("ContralAssetGLAcNo"))
                vOldContralAssetGLAcName = IIf(IsDBNull(.Rows(0).Item("ContralAssetGLAcName")), "", .Rows(0).Item("ContralAssetGLAcName"))
                vOldContraLiabilityGLAcNo = IIf(IsDBNull(.Rows(0).Item("ContraLiabilityGLAcNo")), 0, .Rows(0).Item("ContraLiabilityGLAcNo"))
                vOldContraLiabilityGLAcName = IIf(IsDBNull(.Rows(0).Item("ContraLiabilityGLAcName")), "", .Rows(0).Item("ContraLiabilityGLAcName"))
                vOldMarginGLAcNo = IIf(IsDBNull(.Rows(0).Item("MarginGLAcNo")), 0, .Rows(0).Item("MarginGLAcNo"))
                vOldMarginGLAcName = IIf(IsDBNull(.Rows(0).Item("MarginGLAcName")), "", .Rows(0).Item("MarginGLAcName"))
                vOldCommissionPLAcNo = IIf(IsDBNull(.Rows(0).Item("CommissionPLAcNo")), 0, .Rows(0).Item("CommissionPLAcNo"))
                vOldCommissionPLAcName = IIf(IsDBNull(.Rows(0).Item("CommissionPLAcName")), "", .Rows(0).Item("CommissionPLAcName"))
                vOldChargesPLAcNo = IIf(IsDBNull(.Rows(0).Item("ChargesPLAcNo")), 0, .Rows(0).Item("ChargesPLAcNo"))
                vOldChargesPLAcName = IIf(IsDBNull(.Rows(0).Item("ChargesPLAcName")), "", .Rows(0).Item("ChargesPLAcName"))
                vOldStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                vOldDepAcType = IIf(IsDBNull(.Rows(0).Item("DepAcType")), 0, .Rows(0).Item("DepAcType"))

                vCH = New bChangeHistory
                ' Each entry records the table name "LCControl", the field name, and the raw old
                ' and new values as text. The descriptions are prefixed with the currency, such as
                ' "USD Old MarginGLAcNo: 1020" and "USD New MarginGLAcNo: 2040".
                ' CInt(mvarOperator) rounds the operator and overflows above the Integer range.
                If vOldContralAssetGLAcNo <> ContralAssetGLAcNo Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "ContralAssetGLAcNo", CStr(vOldContralAssetGLAcNo), mvarCurrency & " Old ContralAssetGLAcNo: " & vOldContralAssetGLAcNo, CStr(ContralAssetGLAcNo), mvarCurrency & " New ContralAssetGLAcNo: " & ContralAssetGLAcNo, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                ' Names are compared with <>, which under default binary comparison is
                ' case-sensitive. For example, "Cash" and "CASH" produce an entry.
                If vOldContralAssetGLAcName <> ContralAssetGLAcName Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "ContralAssetGLAcName", vOldContralAssetGLAcName, mvarCurrency & " Old ContralAssetGLAcName: " & vOldContralAssetGLAcName, ContralAssetGLAcName, mvarCurrency & " New ContralAssetGLAcName: " & ContralAssetGLAcName, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldContraLiabilityGLAcNo <> ContraLiabilityGLAcNo Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "ContraLiabilityGLAcNo", CStr(vOldContraLiabilityGLAcNo), mvarCurrency & " Old ContraLiabilityGLAcNo: " & vOldContraLiabilityGLAcNo, CStr(ContraLiabilityGLAcNo), mvarCurrency & " New ContraLiabilityGLAcNo: " & ContraLiabilityGLAcNo, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldContraLiabilityGLAcName <> ContraLiabilityGLAcName Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "ContraLiabilityGLAcName", vOldContraLiabilityGLAcName, mvarCurrency & " Old ContraLiabilityGLAcName: " & vOldContraLiabilityGLAcName, ContraLiabilityGLAcName, mvarCurrency & " New ContraLiabilityGLAcName: " & ContraLiabilityGLAcName, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldMarginGLAcNo <> MarginGLAcNo Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "MarginGLAcNo", CStr(vOldMarginGLAcNo), mvarCurrency & " Old MarginGLAcNo: " & vOldMarginGLAcNo, CStr(MarginGLAcNo), mvarCurrency & " New MarginGLAcNo: " & MarginGLAcNo, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldMarginGLAcName <> MarginGLAcName Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "MarginGLAcName", vOldMarginGLAcName, mvarCurrency & " Old MarginGLAcName: " & vOldMarginGLAcName, MarginGLAcName, mvarCurrency & " New MarginGLAcName: " & MarginGLAcName, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldCommissionPLAcNo <> CommissionPLAcNo Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "CommissionPLAcNo", CStr(vOldCommissionPLAcNo), mvarCurrency & " Old CommissionPLAcNo: " & vOldCommissionPLAcNo, CStr(CommissionPLAcNo), mvarCurrency & " New CommissionPLAcNo: " & CommissionPLAcNo, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldCommissionPLAcName <> CommissionPLAcName Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "CommissionPLAcName", vOldCommissionPLAcName, mvarCurrency & " Old CommissionPLAcName: " & vOldCommissionPLAcName, CommissionPLAcName, mvarCurrency & " New CommissionPLAcName: " & CommissionPLAcName, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldChargesPLAcNo <> ChargesPLAcNo Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "ChargesPLAcNo", CStr(vOldChargesPLAcNo), mvarCurrency & " Old ChargesPLAcNo: " & vOldChargesPLAcNo, CStr(ChargesPLAcNo), mvarCurrency & " New ChargesPLAcNo: " & ChargesPLAcNo, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldChargesPLAcName <> ChargesPLAcName Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "ChargesPLAcName", vOldChargesPLAcName, mvarCurrency & " Old ChargesPLAcName: " & vOldChargesPLAcName, ChargesPLAcName, mvarCurrency & " New ChargesPLAcName: " & ChargesPLAcName, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                vOldChargesPLAcName = IIf(IsDBNull(.Rows(0).Item("ChargesPLAcName")), "", .Rows(0).Item("ChargesPLAcName"))
                ' Status and DepAcType are compared as numbers, so 0 against 2 logs "Old Status:
                ' 0" and "New Status: 2".
                If vOldStatus <> Status Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "Status", CStr(vOldStatus), mvarCurrency & " Old Status: " & vOldStatus, CStr(Status), mvarCurrency & " New Status: " & Status, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
                If vOldDepAcType <> DepAcType Then
                    vChanged = True
                    vCH.AddChanges(9999, vHistoryRefNo, "LCControl", "DepAcType", CStr(vOldDepAcType), mvarCurrency & " Old DepAcType: " & vOldDepAcType, CStr(DepAcType), mvarCurrency & " New DepAcType: " & DepAcType, 0D, 0, vNowDate, CInt(mvarOperator), 0, 0, 0, System.DBNull.Value, vNumCode, 0D, Val(CStr(vEvent)), Nothing)
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the commission pattern list for the given pattern type. Any failure is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Private Function fGetCommiPostReturnList(ByVal pValueType As ChargesPatternIdEnum) As Object

        Try
            Dim vCommission As New bCommission
            ' The return type is Object, so the caller must cast to whatever
            ' bCommission.GetPatternList returns.
            fGetCommiPostReturnList = vCommission.GetPatternList(pValueType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCommiPostReturnList", gModuleName)
        End Try

    End Function

    Public Function IsValid() As Boolean

        ErrorStr = ""
        IsValid = True
        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Creates a new dLcControl on each call and returns its currency table as given. Errors are
    ''' wrapped like those of the other members.
    ''' </summary>
    Public Function GetCurrencyTable() As DataTable
        Try
            Dim objDC As New dLcControl
            GetCurrencyTable = objDC.GetCurrencyTable()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyTable", gModuleName)
        End Try
    End Function
End Class
