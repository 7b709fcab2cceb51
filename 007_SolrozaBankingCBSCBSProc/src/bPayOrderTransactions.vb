' Keeps one pay order transaction in memory as private fields behind properties, and moves it to
' and from the data layer. The lookup methods each ask dPayOrderTransactions for a DataTable and
' store it in rsMain. When that table has rows, FillProperties copies the first row into the
' fields. InsertUpdateRecord goes the other way: FillRs writes the fields back into the first row
' of rsMain, then the table goes back to the data layer to be saved. Because rsMain and dr are
' shared, a save needs a table loaded earlier (or the template that Insert mode loads itself). The
' status checks read the Status and PaymentDate left by a load.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' One instance holds one record at a time, and each successful lookup replaces it. The lookup,
''' save and check methods pass any exception to LANVOVEXError, which wraps it with the method's
''' name and g_modName.
''' </summary>
Public Class bPayOrderTransactions
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Passed to LANVOVEXError with each method's name so that wrapped exceptions say where they came
    ''' from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPayOrderTransactions"
    ''' <summary>
    ''' Set on the first Dispose call so that the table is released only once, even if Dispose is
    ''' called again.
    ''' </summary>
    Dim disposed As Boolean = False

    Private mvarAuto As Integer
    ''' <summary>
    ''' Typed as Object so that it can hold either a date or the DBNull.Value that FillProperties
    ''' stores for a NULL column.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDebitAcno As Double
    Private mvaralphaseries As String
    Private mvarInstrumentNumber As Integer
    Private mvarAccountParticular As String
    Private mvarFavouring As String
    Private mvarAmount As Decimal
    Private mvarCommission As Decimal
    Private mvarCrossingMarking As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Like TrnDate, this holds a date or DBNull.Value; FillRs maps only Nothing to DBNull.
    ''' </summary>
    Private mvarPaymentDate As Object
    Private mvarStatus As Short
    Private mvarDuplicateAlpha As String
    Private mvarDuplicateInstNo As Integer
    Private mvarDuplicateDate As Object
    Private mvarProtectionNumber As Integer
    Private mvarInstrumentFrom As Double
    Private mvarRemmitterName As String
    Private mvarCrDr As Short
    Private mvarAuthoSign1 As Integer
    Private mvarAuthoSign2 As Integer
    Private mvarPrintedStatus As Short
    Private mvarPaidOperator As Integer
    Private mvarPaidSupervisor As Integer
    ''' <summary>
    ''' GetRecordForTrans adds a message line, ending in vbCrLf, each time its lookup finds nothing,
    ''' so the text grows over repeated misses.
    ''' </summary>
    Private ErrorStr As String
    Private mvarCurrencyCode As String
    Private mvarCurrencyRate As Decimal
    Private mvarCurrencyAmount As Decimal
    Private mvarPaidByBranch As Integer

    ''' <summary>
    ''' The last table returned by any lookup. Both FillProperties and FillRs read or write only
    ''' Rows(0), so any further rows are ignored.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' The row FillRs writes into. FillRs sets it to rsMain.Rows(0) before it assigns any column.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Maps to the "Auto" column. Zero stands for NULL in both directions: a NULL is loaded as 0,
    ''' and 0 is saved as DBNull.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal vData As Integer)
            mvarAuto = vData
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal vData As Object)
            mvarTrnDate = vData
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarBranchCode = vData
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

    ''' <summary>
    ''' Appending "" makes the getter return an empty string, not Nothing, when the field was never
    ''' set.
    ''' </summary>
    Public Property alphaseries() As String
        Get
            alphaseries = mvaralphaseries & ""
        End Get
        Set(ByVal vData As String)
            mvaralphaseries = vData
        End Set
    End Property

    Public Property InstrumentNumber() As Integer
        Get
            InstrumentNumber = mvarInstrumentNumber
        End Get
        Set(ByVal vData As Integer)
            mvarInstrumentNumber = vData
        End Set
    End Property

    Public Property AccountParticular() As String
        Get
            AccountParticular = mvarAccountParticular
        End Get
        Set(ByVal vData As String)
            mvarAccountParticular = vData
        End Set
    End Property

    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal vData As String)
            mvarFavouring = vData
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal vData As Decimal)
            mvarAmount = vData
        End Set
    End Property

    Public Property Commission() As Decimal
        Get
            Commission = mvarCommission
        End Get
        Set(ByVal vData As Decimal)
            mvarCommission = vData
        End Set
    End Property

    Public Property CrossingMarking() As Short
        Get
            CrossingMarking = mvarCrossingMarking
        End Get
        Set(ByVal vData As Short)
            mvarCrossingMarking = vData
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

    Public Property PaymentDate() As Object
        Get
            PaymentDate = mvarPaymentDate
        End Get
        Set(ByVal vData As Object)
            mvarPaymentDate = vData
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

    ''' <summary>
    ''' Like alphaseries, appending "" makes an unset value come back as an empty string.
    ''' </summary>
    Public Property DuplicateAlpha() As String
        Get
            DuplicateAlpha = mvarDuplicateAlpha & ""
        End Get
        Set(ByVal vData As String)
            mvarDuplicateAlpha = vData
        End Set
    End Property

    Public Property DuplicateInstNo() As Integer
        Get
            DuplicateInstNo = mvarDuplicateInstNo
        End Get
        Set(ByVal vData As Integer)
            mvarDuplicateInstNo = vData
        End Set
    End Property

    Public Property DuplicateDate() As Object
        Get
            DuplicateDate = mvarDuplicateDate
        End Get
        Set(ByVal vData As Object)
            mvarDuplicateDate = vData
        End Set
    End Property
    Public Property ProtectionNumber() As Integer
        Get
            ProtectionNumber = mvarProtectionNumber
        End Get
        Set(ByVal vData As Integer)
            mvarProtectionNumber = vData
        End Set
    End Property

    Public Property InstrumentFrom() As Double
        Get
            InstrumentFrom = mvarInstrumentFrom
        End Get
        Set(ByVal vData As Double)
            mvarInstrumentFrom = vData
        End Set
    End Property

    Public Property RemmitterName() As String
        Get
            RemmitterName = mvarRemmitterName
        End Get
        Set(ByVal vData As String)
            mvarRemmitterName = vData
        End Set
    End Property

    Public Property CrDr() As Short
        Get
            CrDr = mvarCrDr
        End Get
        Set(ByVal vData As Short)
            mvarCrDr = vData
        End Set
    End Property

    Public Property AuthoSign1() As Integer
        Get
            AuthoSign1 = mvarAuthoSign1
        End Get
        Set(ByVal vData As Integer)
            mvarAuthoSign1 = vData
        End Set
    End Property

    Public Property AuthoSign2() As Integer
        Get
            AuthoSign2 = mvarAuthoSign2
        End Get
        Set(ByVal vData As Integer)
            mvarAuthoSign2 = vData
        End Set
    End Property
    Public Property PrintedStatus() As Short
        Get
            PrintedStatus = mvarPrintedStatus
        End Get
        Set(ByVal vData As Short)
            mvarPrintedStatus = vData
        End Set
    End Property

    Public Property PaidOperator() As Integer
        Get
            PaidOperator = mvarPaidOperator
        End Get
        Set(ByVal vData As Integer)
            mvarPaidOperator = vData
        End Set
    End Property

    Public Property PaidSupervisor() As Integer
        Get
            PaidSupervisor = mvarPaidSupervisor
        End Get
        Set(ByVal vData As Integer)
            mvarPaidSupervisor = vData
        End Set
    End Property

    ''' <summary>
    ''' FillProperties and FillRs use this field and the next four (CurrencyRate, CurrencyAmount,
    ''' DebitAcno, PaidByBranch) directly, not through the properties. For these simple setters the
    ''' effect is the same.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property
    Public Property CurrencyRate() As Decimal
        Get
            CurrencyRate = mvarCurrencyRate
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyRate = value
        End Set
    End Property
    Public Property CurrencyAmount() As Decimal
        Get
            CurrencyAmount = mvarCurrencyAmount
        End Get
        Set(ByVal value As Decimal)
            mvarCurrencyAmount = value
        End Set
    End Property
    Public Property DebitAcno() As Double
        Get
            DebitAcno = mvarDebitAcno
        End Get
        Set(ByVal value As Double)
            mvarDebitAcno = value
        End Set
    End Property
    Public Property PaidByBranch() As Integer
        Get
            PaidByBranch = mvarPaidByBranch
        End Get
        Set(ByVal value As Integer)
            mvarPaidByBranch = value
        End Set
    End Property
    ''' <summary>
    ''' Copies rsMain.Rows(0) into the fields. A NULL number becomes 0 and a NULL string becomes "",
    ''' but the three date columns keep DBNull.Value. Every caller checks Rows.Count first, because
    ''' Rows(0) on an empty table throws. Each IIf returns Object, which is converted to the
    ''' property's type on assignment, so a column value that cannot convert raises an error that is
    ''' wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Const cFnM As String = "FillProperties"
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            ' Dates keep DBNull.Value rather than Nothing. FillRs tests PaymentDate and
            ' DuplicateDate with IsNothing and writes TrnDate unchanged, so a loaded NULL date is
            ' saved back as DBNull.
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), System.DBNull.Value, rsMain.Rows(0)("TrnDate"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            alphaseries = IIf(IsDBNull(rsMain.Rows(0)("AlphaSeries")), "", rsMain.Rows(0)("AlphaSeries"))
            InstrumentNumber = IIf(IsDBNull(rsMain.Rows(0)("InstrumentNumber")), 0, rsMain.Rows(0)("InstrumentNumber"))
            AccountParticular = IIf(IsDBNull(rsMain.Rows(0)("AccountParticular")), "", rsMain.Rows(0)("AccountParticular"))
            Favouring = IIf(IsDBNull(rsMain.Rows(0)("Favouring")), "", rsMain.Rows(0)("Favouring"))
            Amount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))
            Commission = IIf(IsDBNull(rsMain.Rows(0)("Commission")), 0, rsMain.Rows(0)("Commission"))
            CrossingMarking = IIf(IsDBNull(rsMain.Rows(0)("CrossingMarking")), 0, rsMain.Rows(0)("CrossingMarking"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
            Supervisor = IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
            PaymentDate = IIf(IsDBNull(rsMain.Rows(0)("PaymentDate")), System.DBNull.Value, rsMain.Rows(0)("PaymentDate"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            DuplicateAlpha = IIf(IsDBNull(rsMain.Rows(0)("DuplicateAlpha")), "", rsMain.Rows(0)("DuplicateAlpha"))
            DuplicateInstNo = IIf(IsDBNull(rsMain.Rows(0)("DuplicateInstNo")), 0, rsMain.Rows(0)("DuplicateInstNo"))
            DuplicateDate = IIf(IsDBNull(rsMain.Rows(0)("DuplicateDate")), System.DBNull.Value, rsMain.Rows(0)("DuplicateDate"))
            ProtectionNumber = IIf(IsDBNull(rsMain.Rows(0)("ProtectionNumber")), 0, rsMain.Rows(0)("ProtectionNumber"))
            InstrumentFrom = IIf(IsDBNull(rsMain.Rows(0)("InstrumentFrom")), 0, rsMain.Rows(0)("InstrumentFrom"))
            RemmitterName = IIf(IsDBNull(rsMain.Rows(0)("RemmitterName")), "", rsMain.Rows(0)("RemmitterName"))
            CrDr = IIf(IsDBNull(rsMain.Rows(0)("CrDr")), 0, rsMain.Rows(0)("CrDr"))
            AuthoSign1 = IIf(IsDBNull(rsMain.Rows(0)("AuthoSign1")), 0, rsMain.Rows(0)("AuthoSign1"))
            AuthoSign2 = IIf(IsDBNull(rsMain.Rows(0)("AuthoSign2")), 0, rsMain.Rows(0)("AuthoSign2"))
            PrintedStatus = IIf(IsDBNull(rsMain.Rows(0)("PrintedStatus")), 0, rsMain.Rows(0)("PrintedStatus"))
            PaidOperator = IIf(IsDBNull(rsMain.Rows(0)("PaidOperator")), 0, rsMain.Rows(0)("PaidOperator"))
            PaidSupervisor = IIf(IsDBNull(rsMain.Rows(0)("PaidSupervisor")), 0, rsMain.Rows(0)("PaidSupervisor"))
            ' Writes the field directly, so the result is the same as for the property-based lines
            ' above.
            mvarCurrencyCode = IIf(IsDBNull(rsMain.Rows(0)("CurrencyCode")), "", rsMain.Rows(0)("CurrencyCode"))
            mvarCurrencyRate = IIf(IsDBNull(rsMain.Rows(0)("CurrencyRate")), 0, rsMain.Rows(0)("CurrencyRate"))
            mvarCurrencyAmount = IIf(IsDBNull(rsMain.Rows(0)("CurrencyAmount")), 0, rsMain.Rows(0)("CurrencyAmount"))
            mvarDebitAcno = IIf(IsDBNull(rsMain.Rows(0)("DebitAcno")), 0, rsMain.Rows(0)("DebitAcno"))
            mvarPaidByBranch = IIf(IsDBNull(rsMain.Rows(0)("PaidByBranch")), 0, rsMain.Rows(0)("PaidByBranch"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties on Rows(0): each 0 or "" value becomes DBNull. For
    ''' example, an Amount or Commission of exactly 0 is stored as NULL, so a NULL column that was
    ''' loaded as 0 saves back as NULL. Needs rsMain to hold at least one row, either from an
    ''' earlier lookup or from the row InsertUpdateRecord adds.
    ''' </summary>
    Private Sub FillRs()
        Const cFnM As String = "FillRs"
        Try
            dr = rsMain.Rows(0)
            dr("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
            ' TrnDate is written exactly as held, with no test for zero or Nothing, so the caller
            ' or an earlier load must have set a usable value.
            dr("TrnDate") = TrnDate
            dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            ' AlphaSeries and DuplicateAlpha store "" when empty. The other string columns store
            ' DBNull when empty.
            dr("AlphaSeries") = IIf(alphaseries = "", "", alphaseries)
            dr("InstrumentNumber") = IIf(InstrumentNumber = 0, System.DBNull.Value, InstrumentNumber)
            dr("AccountParticular") = IIf(AccountParticular = "", System.DBNull.Value, AccountParticular)
            dr("Favouring") = IIf(Favouring = "", System.DBNull.Value, Favouring)
            dr("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
            dr("Commission") = IIf(Commission = 0, System.DBNull.Value, Commission)
            dr("CrossingMarking") = IIf(CrossingMarking = 0, System.DBNull.Value, CrossingMarking)
            dr("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            ' Only Nothing is turned into DBNull here. A DBNull.Value loaded by FillProperties
            ' passes through unchanged.
            dr("PaymentDate") = IIf(IsNothing(PaymentDate), System.DBNull.Value, PaymentDate)
            dr("Status") = IIf(Status = 0, System.DBNull.Value, Status)
            dr("DuplicateAlpha") = IIf(DuplicateAlpha = "", "", DuplicateAlpha)
            dr("DuplicateInstNo") = IIf(DuplicateInstNo = 0, System.DBNull.Value, DuplicateInstNo)
            dr("DuplicateDate") = IIf(IsNothing(DuplicateDate), System.DBNull.Value, DuplicateDate)
            dr("ProtectionNumber") = IIf(ProtectionNumber = 0, System.DBNull.Value, ProtectionNumber)
            dr("InstrumentFrom") = IIf(InstrumentFrom = 0, System.DBNull.Value, InstrumentFrom)
            dr("RemmitterName") = IIf(RemmitterName = "", System.DBNull.Value, RemmitterName)
            dr("CrDr") = IIf(CrDr = 0, System.DBNull.Value, CrDr)
            dr("AuthoSign1") = IIf(AuthoSign1 = 0, System.DBNull.Value, AuthoSign1)
            dr("AuthoSign2") = IIf(AuthoSign2 = 0, System.DBNull.Value, AuthoSign2)
            dr("PrintedStatus") = IIf(PrintedStatus = 0, System.DBNull.Value, PrintedStatus)
            dr("PaidOperator") = IIf(PaidOperator = 0, System.DBNull.Value, PaidOperator)
            dr("PaidSupervisor") = IIf(PaidSupervisor = 0, System.DBNull.Value, PaidSupervisor)
            dr("CurrencyCode") = IIf(mvarCurrencyCode = "", System.DBNull.Value, mvarCurrencyCode)
            ' CurrencyRate and CurrencyAmount are written even when they are zero, so 0 is saved
            ' as 0 rather than NULL.
            dr("CurrencyRate") = mvarCurrencyRate
            dr("CurrencyAmount") = mvarCurrencyAmount
            dr("DebitAcno") = IIf(mvarDebitAcno = 0, System.DBNull.Value, mvarDebitAcno)
            dr("PaidByBranch") = IIf(mvarPaidByBranch = 0, System.DBNull.Value, mvarPaidByBranch)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads by AutoNo, TrnDate and BranchCode, and returns True only when the data layer returns
    ''' at least one row. With no rows, the function ends without assigning a result, so it returns
    ''' False. The old property values stay in place, but rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByRef AutoNo As Integer, ByRef TrnDate As Object, ByRef BranchCode As Integer) As Boolean
        Const cFnM As String = "GetRecord"

        Dim objPayOrderTransactions As dPayOrderTransactions

        Try
            objPayOrderTransactions = New dPayOrderTransactions
            rsMain = objPayOrderTransactions.GetRecord(AutoNo, TrnDate, BranchCode, Nothing)
            ' Count is compared with zero, so one matching row or several both count as found, and
            ' FillProperties uses the first.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        Finally
            ' The Finally block runs on the Exit Function path as well as on errors.
            objPayOrderTransactions = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Looks up a pay order by branch, account, date and instrument number. Whether the data layer
    ''' should check the transaction date depends on the remittance parameter
    ''' CheckTrndateForPayorder read for this account. If that parameter is not found, bIsValidDate
    ''' stays False.
    ''' </summary>
    Public Function GetRecordForTrans(ByVal BranchID As Integer, ByVal Acno As Double, ByVal TrnDate As Object, ByVal InstrumentNo As Integer) As Boolean
        Const cFnM As String = "GetRecordForTrans"

        Dim bIsValidDate, bRet As Boolean
        Dim objRemitParameters As New bRemitParameters
        Dim objPayOrderTransactions As dPayOrderTransactions
        Try
            If objRemitParameters.GetRecord(9999, RemittanceParam.CheckTrndateForPayorder, Acno) Then
                ' Only a stored value of exactly 1 turns on the date check. Any other value leaves
                ' it off.
                bIsValidDate = IIf(objRemitParameters.CheckTrndateForPay = 1, True, False)
            End If
            objPayOrderTransactions = New dPayOrderTransactions
            ' bIsValidDate is passed as the last argument, so the parameter read above controls
            ' how the data layer matches TrnDate.
            rsMain = objPayOrderTransactions.GetRecordForTrans(BranchID, Acno, TrnDate, InstrumentNo, Nothing, bIsValidDate)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordForTrans = True
                Exit Function
            Else
                ' The message is appended to the message text this object has gathered so far, not
                ' put in its place.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1242") & vbCrLf
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        Finally
            objPayOrderTransactions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses a separate bPayOrderTransactions object so that this object's loaded record is not
    ''' overwritten. The branch, account and date come from this object's BranchCode, Acno and
    ''' TrnDate, which must be set beforehand; only the instrument number comes from the caller.
    ''' </summary>
    Public Function InstrumentStatus(ByRef InstrumentNo As Integer, ByRef BCPOPaymentDate As Object) As BCPOStatusEnum
        Const cFnM As String = "InstrumentStatus "
        Dim objPayOrderTxn As bPayOrderTransactions
        Try
            objPayOrderTxn = New bPayOrderTransactions
            ' When nothing is found, the not-found message goes into the temporary object's
            ' ErrorStr, not this object's.
            If Not objPayOrderTxn.GetRecordForTrans(BranchCode, Acno, TrnDate, InstrumentNo) Then
                InstrumentStatus = BCPOStatusEnum.Instruction_Not_Found
                Exit Function
            Else
                Select Case objPayOrderTxn.Status
                    Case BCPOStatusEnum.Remitted
                        InstrumentStatus = BCPOStatusEnum.Remitted
                        ' A NULL payment date is returned as Nothing. For Remitted, Paid and
                        ' Revalidated, BCPOPaymentDate receives the date or Nothing.
                        BCPOPaymentDate = IIf(IsDateNull(objPayOrderTxn.PaymentDate), Nothing, objPayOrderTxn.PaymentDate)
                        Exit Function
                    Case BCPOStatusEnum.Paid
                        InstrumentStatus = BCPOStatusEnum.Paid
                        BCPOPaymentDate = IIf(IsDateNull(objPayOrderTxn.PaymentDate), Nothing, objPayOrderTxn.PaymentDate)
                        Exit Function
                    Case BCPOStatusEnum.Payment_Stopped
                        ' For Payment_Stopped, BCPOPaymentDate is left as the caller passed it.
                        InstrumentStatus = BCPOStatusEnum.Payment_Stopped
                        Exit Function
                    Case BCPOStatusEnum.Revalidated
                        InstrumentStatus = BCPOStatusEnum.Revalidated
                        BCPOPaymentDate = IIf(IsDateNull(objPayOrderTxn.PaymentDate), Nothing, objPayOrderTxn.PaymentDate)
                        Exit Function
                End Select
                ' Any status that matches none of these cases reaches this line with no result
                ' assigned, so the function returns the enum's default value.
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        Finally
            objPayOrderTxn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever the data layer's InsertUpdateRecord returns. In Update mode, this relies on
    ''' rsMain from an earlier lookup, because FillRs writes into its first row.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cFnM As String = "InsertUpdateRecord"

        Dim bRet As Boolean
        Dim objPayOrderTransactions As dPayOrderTransactions

        Try
            objPayOrderTransactions = New dPayOrderTransactions
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Called with AutoNo 0 and BranchCode 0 to obtain a table with the right columns.
                ' FillRs then writes into Rows(0), so the newly added row is the target only when
                ' this lookup returns no rows.
                GetRecord(0, TrnDate, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            bRet = objPayOrderTransactions.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = bRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        Finally
            objPayOrderTransactions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the Status already loaded into this object and gives a reason in strMsg for each
    ''' status that blocks use. The Remitted and Paid messages put PaymentDate into their {0}
    ''' placeholder. Any status outside the five cases listed counts as valid, and strMsg is set to
    ''' "".
    ''' </summary>
    Public Function IsValidInstrument(ByRef strMsg As String) As Boolean
        Const cFnM As String = "IsValidInstrument"
        Try
            IsValidInstrument = False
            Select Case Status
                Case BCPOStatusEnum.Remitted
                    strMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1243"), PaymentDate)
                    Exit Function
                Case BCPOStatusEnum.Paid
                    strMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1244"), PaymentDate)
                    Exit Function
                Case BCPOStatusEnum.Payment_Stopped
                    strMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1245")
                    Exit Function
                Case BCPOStatusEnum.BCPODuplicateIssued
                    strMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1246")
                    Exit Function
                Case BCPOStatusEnum.Revalidated
                    strMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg1247")
                    Exit Function
                Case Else
                    IsValidInstrument = True
                    strMsg = ""
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's printing list with a PrintDesc text added to each row. The optional
    ''' AutoNo bounds narrow the range only when they are supplied.
    ''' </summary>
    Public Function GetListForPrinting(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal PrintStatus As PrintInstrumentEnum, ByVal pAcNo As Double, Optional ByRef FromAutoNo As Object = Nothing, Optional ByRef ToAutoNo As Object = Nothing) As DataTable
        Const cFnM As String = "GetListForPrinting "
        Dim objPayOrderTransactions As dPayOrderTransactions
        Dim rsTemp As DataTable
        Try
            Dim i As DataRow
            objPayOrderTransactions = New dPayOrderTransactions
            ' Each branch passes a bound when it is set and Nothing when it is not, so the data
            ' layer receives Nothing for any bound the caller left out.
            If Not IsNothing(FromAutoNo) Then
                If Not IsNothing(ToAutoNo) Then
                    rsTemp = objPayOrderTransactions.GetListForPrinting(iBranchId, vTrnDate, PrintStatus, pAcNo, FromAutoNo, ToAutoNo)
                Else
                    rsTemp = objPayOrderTransactions.GetListForPrinting(iBranchId, vTrnDate, PrintStatus, pAcNo, FromAutoNo, Nothing)
                End If
            ElseIf Not IsNothing(ToAutoNo) Then
                rsTemp = objPayOrderTransactions.GetListForPrinting(iBranchId, vTrnDate, PrintStatus, pAcNo, Nothing, ToAutoNo)
            Else
                rsTemp = objPayOrderTransactions.GetListForPrinting(iBranchId, vTrnDate, PrintStatus, pAcNo, Nothing, Nothing)
            End If
            ' A Nothing table from the data layer is returned as Nothing, and the row loop is
            ' skipped.
            If rsTemp Is Nothing Then
                GetListForPrinting = Nothing
                Exit Function
            End If
            For Each i In rsTemp.Rows
                ' OrElse skips the numeric comparison for DBNull values. NULL or 0 gives
                ' "Not-Printed", 1 gives "Printed", and any other value leaves PrintDesc as the
                ' data layer returned it. The table must contain a PrintDesc column.
                If IsDBNull(i("PrintedStatus")) OrElse i("PrintedStatus") = 0 Then
                    i("PrintDesc") = "Not-Printed"
                ElseIf i("PrintedStatus") = 1 Then
                    i("PrintDesc") = "Printed"
                End If
            Next i
            GetListForPrinting = rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        Finally
            objPayOrderTransactions = Nothing
            ' Setting rsTemp to Nothing does not affect the caller, because the function's return
            ' value already holds its own reference to the table.
            rsTemp = Nothing
        End Try
    End Function


    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Looks up a pay order by branch and instrument number. The account, date, payment flag and
    ''' amount are passed to the data layer unchanged. Returns True when at least one row comes back
    ''' and loads the first row into the properties; otherwise it returns False.
    ''' </summary>
    Public Function GetRecordByInstrNo(ByVal pBranchId As Integer, ByVal pInstrNo As Integer, Optional ByRef pAcNo As Double = 0, Optional ByRef pTrnDate As Object = "", Optional ByRef sQuery As Object = Nothing, Optional ByVal pIsForPayment As Boolean = False, Optional ByVal pTrnAmt As Decimal = 0) As Boolean
        Const cFnM As String = "GetRecordByInstrNo"
        Dim objPayOrderTransactions As dPayOrderTransactions

        Try
            objPayOrderTransactions = New dPayOrderTransactions
            rsMain = objPayOrderTransactions.GetRecordByInstrNo(pBranchId, pInstrNo, pAcNo, pTrnDate, Nothing, pIsForPayment, pTrnAmt)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByInstrNo = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        Finally
            objPayOrderTransactions = Nothing
        End Try

    End Function


#Region "IDisposable Members"

    ''' <summary>
    ''' Runs the cleanup through Dispose(True) and then tells the garbage collector not to finalize
    ''' this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The cleanup runs the same way whatever the value of disposing. It clears and disposes
    ''' rsMain, then drops both the table and the row references, so the lookups must run again
    ''' before any save.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Check to see if Dispose has already been called.
        If Not Me.disposed Then
            disposed = True
            If Not (rsMain Is Nothing) Then
                ' Rows.Count is an Integer used as a condition, so any non-zero count counts as
                ' True.
                If rsMain.Rows.Count Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
            dr = Nothing
        End If
    End Sub


#End Region


    ''' <summary>
    ''' Returns the data layer's table directly and leaves rsMain and the properties untouched. Its
    ''' errors are wrapped under the name "GetRecordForTrans", the value of the constant this method
    ''' declares.
    ''' </summary>
    Public Function GetRecordForTransGrid(ByVal iBranchID As Integer, ByVal iAcNo As Double, ByVal iTrnDate As Object, ByVal iInstrumentNo As Integer, ByVal iAmount As Decimal) As DataTable
        Const cFnM As String = "GetRecordForTrans"

        Dim objPayOrderTransactions As dPayOrderTransactions
        Try

            objPayOrderTransactions = New dPayOrderTransactions
            GetRecordForTransGrid = objPayOrderTransactions.GetRecordForTransGrid(iBranchID, iAcNo, iTrnDate, iInstrumentNo, iAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFnM, g_modName)
        End Try
    End Function
End Class
