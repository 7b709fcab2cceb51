' Keeps the public provident fund control settings for one currency: deposit limits, amount
' multiple, interest rate, instalment years, loan and withdrawal percentages, tenures and penalty.
' GetRecord loads the currency's PPFCONTROL row through the data layer into the shared table
' rsMain, and FillProperties copies that row into the properties. InsertUpdateRecord either adds a
' row or logs field changes through RecordChanges, then FillRs writes the properties back into the
' table before the data layer saves it. Zero or empty values stand for NULL in both directions,
' and IsValid checks eight of the settings for non-zero values, gathering messages in ErrorStr.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData.dbHelper
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bPPFControl
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each method's own cFunName to LANVOVEXError, so a rethrown error names both the
    ''' class and the failing method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPPFControl"

    ''' <summary>
    ''' Each field backs one public property. Zero, or an empty string for the currency, means the
    ''' column holds NULL: FillProperties reads NULL as 0 and FillRs writes 0 back as NULL.
    ''' </summary>
    Private mvarMinDepositAmt As Decimal
    Private mvarMaxDepositAmt As Decimal
    Private mvarAmtMultipleof As Short
    Private mvarInterestRate As Decimal
    Private mvarMinInstYear As Short
    Private mvarMaxInstYear As Short
    Private mvarLoanAmtPercentage As Decimal
    Private mvarWithdrawAmtPercentage As Decimal
    Private mvarCurrencyCode As String
    Private mvarAcTenure As Integer
    Private mvarAcExtTenure As Integer
    Private mvarPenalty As Decimal
    Private mvarloanrepaytenure As Integer
    Private mvarloanAvaTill As Integer
    Private mvarWithAvaAfter As Integer
    Private mvarSecondAmtPercentage As Decimal
    Private mvarSecondWithAvaAfter As Integer
    Private mvarLoanAvaAfter As Integer

    ''' <summary>
    ''' Set by the caller and passed into every change-history entry that RecordChanges writes;
    ''' nothing in this class assigns it.
    ''' </summary>
    Public Operator_Renamed As Integer
    ''' <summary>
    ''' Shared table: GetRecord loads it, FillRs edits its first row, RecordChanges reads the stored
    ''' values from it, and InsertUpdateRecord hands the whole table to the data layer.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row being edited: InsertUpdateRecord points it at a new or existing row, and FillRs always
    ''' resets it to the table's first row.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Holds the messages from the last IsValid call, one per line. It is reset at the start of
    ''' every call.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' The properties are plain get and set with no checks, so any value is accepted until IsValid
    ''' runs.
    ''' </summary>
    Public Property MinDepositAmt() As Decimal
        Get
            MinDepositAmt = mvarMinDepositAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMinDepositAmt = Value
        End Set
    End Property
    Public Property MaxDepositAmt() As Decimal
        Get
            MaxDepositAmt = mvarMaxDepositAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxDepositAmt = Value
        End Set
    End Property
    Public Property AmtMultipleof() As Short
        Get
            AmtMultipleof = mvarAmtMultipleof
        End Get
        Set(ByVal Value As Short)
            mvarAmtMultipleof = Value
        End Set
    End Property
    Public Property InterestRate() As Decimal
        Get
            InterestRate = mvarInterestRate
        End Get
        Set(ByVal Value As Decimal)
            mvarInterestRate = Value
        End Set
    End Property
    Public Property MinInstYear() As Short
        Get
            MinInstYear = mvarMinInstYear
        End Get
        Set(ByVal Value As Short)
            mvarMinInstYear = Value
        End Set
    End Property
    Public Property MaxInstYear() As Short
        Get
            MaxInstYear = mvarMaxInstYear
        End Get
        Set(ByVal Value As Short)
            mvarMaxInstYear = Value
        End Set
    End Property
    Public Property LoanAmtPercentage() As Decimal
        Get
            LoanAmtPercentage = mvarLoanAmtPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarLoanAmtPercentage = Value
        End Set
    End Property
    Public Property WithdrawAmtPercentage() As Decimal
        Get
            WithdrawAmtPercentage = mvarWithdrawAmtPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarWithdrawAmtPercentage = Value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property AcTenure() As Integer
        Get
            AcTenure = mvarAcTenure
        End Get
        Set(ByVal Value As Integer)
            mvarAcTenure = Value
        End Set
    End Property
    Public Property AcExtTenure() As Integer
        Get
            AcExtTenure = mvarAcExtTenure
        End Get
        Set(ByVal Value As Integer)
            mvarAcExtTenure = Value
        End Set
    End Property
    Public Property Penalty() As Decimal
        Get
            Penalty = mvarPenalty
        End Get
        Set(ByVal Value As Decimal)
            mvarPenalty = Value
        End Set
    End Property
    Public Property loanrepaytenure() As Integer
        Get
            loanrepaytenure = mvarloanrepaytenure
        End Get
        Set(ByVal Value As Integer)
            mvarloanrepaytenure = Value
        End Set
    End Property
    Public Property loanAvaTill() As Integer
        Get
            loanAvaTill = mvarloanAvaTill
        End Get
        Set(ByVal Value As Integer)
            mvarloanAvaTill = Value
        End Set
    End Property
    Public Property WithAvaAfter() As Integer
        Get
            WithAvaAfter = mvarWithAvaAfter
        End Get
        Set(ByVal Value As Integer)
            mvarWithAvaAfter = Value
        End Set
    End Property
    Public Property SecondAmtPercentage() As Decimal
        Get
            SecondAmtPercentage = mvarSecondAmtPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarSecondAmtPercentage = Value
        End Set
    End Property
    Public Property LoanAvaAfter() As Integer
        Get
            LoanAvaAfter = mvarLoanAvaAfter
        End Get
        Set(ByVal Value As Integer)
            mvarLoanAvaAfter = Value
        End Set
    End Property
    Public Property SecondWithAvaAfter() As Integer
        Get
            SecondWithAvaAfter = mvarSecondWithAvaAfter
        End Get
        Set(ByVal Value As Integer)
            mvarSecondWithAvaAfter = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies the first row of rsMain into the properties. It needs at least one row, so GetRecord
    ''' calls it only after checking the row count.
    ''' </summary>
    Private Sub FillProperties()
        Const cFunName As String = "FillProperties"
        Try
            ' A NULL column becomes 0 here. For example, a NULL MinDepositAmt reads as 0, and
            ' IsValid then reports it as missing.
            MinDepositAmt = IIf(IsDBNull(rsMain.Rows(0)("MinDepositAmt")), 0, rsMain.Rows(0)("MinDepositAmt"))
            MaxDepositAmt = IIf(IsDBNull(rsMain.Rows(0)("MaxDepositAmt")), 0, rsMain.Rows(0)("MaxDepositAmt"))
            ' IIf evaluates both branches and returns Object, and the value is converted to Short
            ' on assignment. A stored value outside the Short range throws, and the exception is
            ' rethrown through LANVOVEXError.
            AmtMultipleof = IIf(IsDBNull(rsMain.Rows(0)("AmtMultipleof")), 0, rsMain.Rows(0)("AmtMultipleof"))
            InterestRate = IIf(IsDBNull(rsMain.Rows(0)("InterestRate")), 0, rsMain.Rows(0)("InterestRate"))
            MinInstYear = IIf(IsDBNull(rsMain.Rows(0)("MinInstYear")), 0, rsMain.Rows(0)("MinInstYear"))
            MaxInstYear = IIf(IsDBNull(rsMain.Rows(0)("MaxInstYear")), 0, rsMain.Rows(0)("MaxInstYear"))
            LoanAmtPercentage = IIf(IsDBNull(rsMain.Rows(0)("LoanAmtPercentage")), 0, rsMain.Rows(0)("LoanAmtPercentage"))
            WithdrawAmtPercentage = IIf(IsDBNull(rsMain.Rows(0)("WithdrawAmtPercentage")), 0, rsMain.Rows(0)("WithdrawAmtPercentage"))
            ' The table column is named Currency while the property is CurrencyCode. A NULL
            ' currency becomes an empty string.
            CurrencyCode = IIf(IsDBNull(rsMain.Rows(0)("Currency")), "", rsMain.Rows(0)("Currency"))
            AcTenure = IIf(IsDBNull(rsMain.Rows(0)("AcTenure")), 0, rsMain.Rows(0)("AcTenure"))
            AcExtTenure = IIf(IsDBNull(rsMain.Rows(0)("AcExtTenure")), 0, rsMain.Rows(0)("AcExtTenure"))
            Penalty = IIf(IsDBNull(rsMain.Rows(0)("Penalty")), 0, rsMain.Rows(0)("Penalty"))
            loanrepaytenure = IIf(IsDBNull(rsMain.Rows(0)("loanrepaytenure")), 0, rsMain.Rows(0)("loanrepaytenure"))
            loanAvaTill = IIf(IsDBNull(rsMain.Rows(0)("loanAvaTill")), 0, rsMain.Rows(0)("loanAvaTill"))
            WithAvaAfter = IIf(IsDBNull(rsMain.Rows(0)("WithAvaAfter")), 0, rsMain.Rows(0)("WithAvaAfter"))
            SecondAmtPercentage = IIf(IsDBNull(rsMain.Rows(0)("SecondAmtPercentage")), 0, rsMain.Rows(0)("SecondAmtPercentage"))
            LoanAvaAfter = IIf(IsDBNull(rsMain.Rows(0)("LoanAvaAfter")), 0, rsMain.Rows(0)("LoanAvaAfter"))
            SecondWithAvaAfter = IIf(IsDBNull(rsMain.Rows(0)("SecondWithAvaAfter")), 0, rsMain.Rows(0)("SecondWithAvaAfter"))
        Catch excExcep As Exception
            Throw LANVOVEXError(excExcep, cFunName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: writes each property into the table's first row, turning 0 or ""
    ''' back into DBNull so the round trip keeps NULLs.
    ''' </summary>
    Private Sub FillRs()
        Const cFunName As String = "FillRs"
        Try
            ' Always row 0, whatever dr pointed at before. Any later write goes to the first row
            ' of the table.
            dr = rsMain.Rows(0)
            ' For example, a MinDepositAmt of 0 is stored as NULL, while 500 is stored as 500.
            ' Because of this, a real zero can't be saved for any of these columns.
            dr("MinDepositAmt") = IIf(MinDepositAmt = 0, DBNull.Value, MinDepositAmt)
            dr("MaxDepositAmt") = IIf(MaxDepositAmt = 0, DBNull.Value, MaxDepositAmt)
            dr("AmtMultipleof") = IIf(AmtMultipleof = 0, DBNull.Value, AmtMultipleof)
            dr("InterestRate") = IIf(InterestRate = 0, DBNull.Value, InterestRate)
            dr("MinInstYear") = IIf(MinInstYear = 0, DBNull.Value, MinInstYear)
            dr("MaxInstYear") = IIf(MaxInstYear = 0, DBNull.Value, MaxInstYear)
            dr("LoanAmtPercentage") = IIf(LoanAmtPercentage = 0, DBNull.Value, LoanAmtPercentage)
            dr("WithdrawAmtPercentage") = IIf(WithdrawAmtPercentage = 0, DBNull.Value, WithdrawAmtPercentage)
            ' An empty CurrencyCode is stored as NULL.
            dr("Currency") = IIf(CurrencyCode = "", DBNull.Value, CurrencyCode)
            dr("AcTenure") = IIf(AcTenure = 0, DBNull.Value, AcTenure)
            dr("AcExtTenure") = IIf(AcExtTenure = 0, DBNull.Value, AcExtTenure)
            dr("Penalty") = IIf(Penalty = 0, DBNull.Value, Penalty)
            dr("loanrepaytenure") = IIf(loanrepaytenure = 0, DBNull.Value, loanrepaytenure)
            dr("loanAvaTill") = IIf(loanAvaTill = 0, DBNull.Value, loanAvaTill)
            dr("WithAvaAfter") = IIf(WithAvaAfter = 0, DBNull.Value, WithAvaAfter)
            dr("SecondAmtPercentage") = IIf(SecondAmtPercentage = 0, DBNull.Value, SecondAmtPercentage)
            dr("LoanAvaAfter") = IIf(LoanAvaAfter = 0, DBNull.Value, LoanAvaAfter)
            dr("SecondWithAvaAfter") = IIf(SecondWithAvaAfter = 0, DBNull.Value, SecondWithAvaAfter)
        Catch excExcep As Exception
            Throw LANVOVEXError(excExcep, cFunName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the PPFCONTROL row for a currency and returns True only when a row is found. Otherwise
    ''' it returns False, leaves the properties unchanged and keeps rsMain as the empty table.
    ''' </summary>
    Public Function GetRecord(Optional ByVal mCurrencyCode As String = "") As Boolean
        Const cFunName As String = "GetRecord"
        Dim objData As Solroza.Banking.CBS.CBSData.dPPFControl
        Try
            objData = New Solroza.Banking.CBS.CBSData.dPPFControl
            ' The argument takes priority. When it is empty, the CurrencyCode property is used
            ' instead. If that property was never set it is Nothing, and ToUpper throws, which
            ' surfaces through LANVOVEXError.
            If mCurrencyCode <> "" Then
                ' Both sides are upper-cased, so the match ignores case. Single quotes are doubled
                ' before the code is put into the SQL literal, so a code such as a'b is sent as
                ' 'A''B'.
                rsMain = objData.GetRecord(GetSelectQuery("PPFCONTROL") & " WHERE UPPER(currency)='" & mCurrencyCode.ToUpper.Replace("'", "''") & "'")
            Else
                rsMain = objData.GetRecord(GetSelectQuery("PPFCONTROL") & " WHERE UPPER(currency)='" & CurrencyCode.ToUpper.Replace("'", "''") & "'")
            End If

            ' A non-zero row count converts to True. Only the first row is used if there are
            ' several.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch excExcep As Exception
            Throw LANVOVEXError(excExcep, cFunName, g_modName)
        Finally
            ' Drops the data-layer object whether the load succeeded or failed.
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Adds a row for a new record, or logs the changed values and updates the loaded row. It then
    ''' passes the whole table to the data layer and returns that call's result. Any failure is
    ''' rethrown through LANVOVEXError tagged with cFunName and g_modName.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cFunName As String = "InsertUpdateRecord"
        Dim objData As Solroza.Banking.CBS.CBSData.dPPFControl
        Try
            objData = New Solroza.Banking.CBS.CBSData.dPPFControl
            ' The table is reloaded for every insert, and for an update only if nothing was loaded
            ' yet. An update on a table that is already loaded therefore compares against the
            ' values read when it was loaded.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Uses the CurrencyCode property. If a row exists it also runs FillProperties,
                ' which replaces any property values the caller set before this call with the
                ' stored ones.
                GetRecord()
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row is added to the table before FillRs runs. FillRs then writes to row
                ' 0, which is this row only when the load found no existing row.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                ' An update needs an existing row. If the load found none, Rows(0) throws and the
                ' error is rethrown with this method's name.
                dr = rsMain.Rows(0)
                ' Must run before FillRs. RecordChanges reads the old values from the row and
                ' compares them with the properties, and after FillRs the row would already hold
                ' the new values, so no change would be logged.
                RecordChanges()
            End If
            FillRs()
            ' The result is whatever the data layer reports for saving the whole table, including
            ' the added row on insert.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch excExcep As Exception
            Throw LANVOVEXError(excExcep, cFunName, g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history entry for each setting whose stored value differs from its
    ''' property. All entries written in one call share a single batch number, company 9999 and the
    ''' working date.
    ''' </summary>
    Private Sub RecordChanges()
        Dim cFunName As String = "RecordChanges"
        Try
            ' Fixed company number, used both to fetch the working date and as the company on
            ' every entry. The module ID is the common module.
            Dim mvarCompID As Short = 9999
            Dim mvarModuleID As Short = ModuleIDEnum.CommonModule
            Dim Mode As Boolean
            Dim intVoucherNo As Integer
            ' Working date for company 9999, used as the date on every entry.
            Dim dtOpDate As Object = FetchWorkingDate(mvarCompID)
            Dim intNumCode As Integer

            ' Looks up the numeric code of the record's currency, which is passed into every
            ' entry.
            With New bCurrency
                .GetRecord(mvarCurrencyCode)
                intNumCode = .NumCode
            End With
            ' If the currency lookup gives 0, for example because no currency record was found, 1
            ' is used instead.
            If intNumCode = 0 Then intNumCode = 1


            ' A new batch number is drawn on every call, even if no field turns out to have
            ' changed.
            intVoucherNo = CInt(New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))


            With rsMain
                ' Old values are read with the same NULL-to-0 rule as FillProperties, so a NULL
                ' column compared with a property of 0 does not count as a change.
                Dim pMinDepositAmt1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("MinDepositAmt")), 0, rsMain.Rows(0)("MinDepositAmt"))
                Dim pMaxDepositAmt1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("MaxDepositAmt")), 0, rsMain.Rows(0)("MaxDepositAmt"))
                ' These columns are converted to Short, like the matching properties, so the
                ' comparison is between values of the same type.
                Dim pAmtMultipleof1 As Short = IIf(IsDBNull(rsMain.Rows(0)("AmtMultipleof")), 0, rsMain.Rows(0)("AmtMultipleof"))
                Dim pInterestRate1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("InterestRate")), 0, rsMain.Rows(0)("InterestRate"))
                Dim pMinInstYear1 As Short = IIf(IsDBNull(rsMain.Rows(0)("MinInstYear")), 0, rsMain.Rows(0)("MinInstYear"))
                Dim pMaxInstYear1 As Short = IIf(IsDBNull(rsMain.Rows(0)("MaxInstYear")), 0, rsMain.Rows(0)("MaxInstYear"))
                Dim pLoanAmtPercentage1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("LoanAmtPercentage")), 0, rsMain.Rows(0)("LoanAmtPercentage"))
                Dim pWithdrawAmtPercentage1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("WithdrawAmtPercentage")), 0, rsMain.Rows(0)("WithdrawAmtPercentage"))
                Dim pAcTenure1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("AcTenure")), 0, rsMain.Rows(0)("AcTenure"))
                Dim pAcExtTenure1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("AcExtTenure")), 0, rsMain.Rows(0)("AcExtTenure"))
                Dim pPenalty1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("Penalty")), 0, rsMain.Rows(0)("Penalty"))
                Dim ploanrepaytenure1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("loanrepaytenure")), 0, rsMain.Rows(0)("loanrepaytenure"))
                Dim ploanAvaTill1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("loanAvaTill")), 0, rsMain.Rows(0)("loanAvaTill"))
                Dim pWithAvaAfter1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("WithAvaAfter")), 0, rsMain.Rows(0)("WithAvaAfter"))
                Dim pSecondAmtPercentage1 As Decimal = IIf(IsDBNull(rsMain.Rows(0)("SecondAmtPercentage")), 0, rsMain.Rows(0)("SecondAmtPercentage"))
                Dim pLoanAvaAfter1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("LoanAvaAfter")), 0, rsMain.Rows(0)("LoanAvaAfter"))
                Dim pSecondWithAvaAfter1 As Integer = IIf(IsDBNull(rsMain.Rows(0)("SecondWithAvaAfter")), 0, rsMain.Rows(0)("SecondWithAvaAfter"))

                ' For each setting, a difference adds an entry with the table name, field name,
                ' old and new values as strings, and texts led by the currency code. For example,
                ' stored 7.1 and property 7.5 give "<code> Old InterestRate: 7.1" and "<code> New
                ' InterestRate: 7.5". CurrencyCode itself is never compared.
                With New bChangeHistory
                    If pMinDepositAmt1 <> MinDepositAmt Then
                        Mode = True
                        ' The module ID is passed as Val(CStr(...)), a Double, for the module
                        ' argument. Operator_Renamed is passed in the same position in every call.
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "MinDepositAmt", CStr(pMinDepositAmt1), mvarCurrencyCode & " Old MinDepositAmt: " & pMinDepositAmt1, CStr(MinDepositAmt), mvarCurrencyCode & " New MinDepositAmt: " & MinDepositAmt, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pMaxDepositAmt1 <> MaxDepositAmt Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "MaxDepositAmt", CStr(pMaxDepositAmt1), mvarCurrencyCode & " Old MaxDepositAmt: " & pMaxDepositAmt1, CStr(MaxDepositAmt), mvarCurrencyCode & " New MaxDepositAmt: " & MaxDepositAmt, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pAmtMultipleof1 <> AmtMultipleof Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "AmtMultipleof", CStr(pAmtMultipleof1), mvarCurrencyCode & " Old AmtMultipleof: " & pAmtMultipleof1, CStr(AmtMultipleof), mvarCurrencyCode & " New AmtMultipleof: " & AmtMultipleof, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pInterestRate1 <> InterestRate Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "InterestRate", CStr(pInterestRate1), mvarCurrencyCode & " Old InterestRate: " & pInterestRate1, CStr(InterestRate), mvarCurrencyCode & " New InterestRate: " & InterestRate, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pMinInstYear1 <> MinInstYear Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "MinInstYear", CStr(pMinInstYear1), mvarCurrencyCode & " Old MinInstYear: " & pMinInstYear1, CStr(MinInstYear), mvarCurrencyCode & " New MinInstYear: " & MinInstYear, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pMaxInstYear1 <> MaxInstYear Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "MaxInstYear", CStr(pMaxInstYear1), mvarCurrencyCode & " Old MaxInstYear: " & pMaxInstYear1, CStr(MaxInstYear), mvarCurrencyCode & " New MaxInstYear: " & MaxInstYear, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pLoanAmtPercentage1 <> LoanAmtPercentage Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "LoanAmtPercentage", CStr(pLoanAmtPercentage1), mvarCurrencyCode & " Old LoanAmtPercentage: " & pLoanAmtPercentage1, CStr(LoanAmtPercentage), mvarCurrencyCode & " New LoanAmtPercentage: " & LoanAmtPercentage, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pWithdrawAmtPercentage1 <> WithdrawAmtPercentage Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "WithdrawAmtPercentage", CStr(pWithdrawAmtPercentage1), mvarCurrencyCode & " Old WithdrawAmtPercentage: " & pWithdrawAmtPercentage1, CStr(WithdrawAmtPercentage), mvarCurrencyCode & " New WithdrawAmtPercentage: " & WithdrawAmtPercentage, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pAcTenure1 <> AcTenure Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "AcTenure", CStr(pAcTenure1), mvarCurrencyCode & " Old AcTenure: " & pAcTenure1, CStr(AcTenure), mvarCurrencyCode & " New AcTenure: " & AcTenure, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pAcExtTenure1 <> AcExtTenure Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "AcExtTenure", CStr(pAcExtTenure1), mvarCurrencyCode & " Old AcExtTenure: " & pAcExtTenure1, CStr(AcExtTenure), mvarCurrencyCode & " New AcExtTenure: " & AcExtTenure, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pPenalty1 <> Penalty Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "Penalty", CStr(pPenalty1), mvarCurrencyCode & " Old Penalty: " & pPenalty1, CStr(Penalty), mvarCurrencyCode & " New Penalty: " & Penalty, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If ploanrepaytenure1 <> loanrepaytenure Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "loanrepaytenure", CStr(ploanrepaytenure1), mvarCurrencyCode & " Old loanrepaytenure: " & ploanrepaytenure1, CStr(loanrepaytenure), mvarCurrencyCode & " New loanrepaytenure: " & loanrepaytenure, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If ploanAvaTill1 <> loanAvaTill Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "loanAvaTill", CStr(ploanAvaTill1), mvarCurrencyCode & " Old loanAvaTill: " & ploanAvaTill1, CStr(loanAvaTill), mvarCurrencyCode & " New loanAvaTill: " & loanAvaTill, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pWithAvaAfter1 <> WithAvaAfter Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "WithAvaAfter", CStr(pWithAvaAfter1), mvarCurrencyCode & " Old WithAvaAfter: " & pWithAvaAfter1, CStr(WithAvaAfter), mvarCurrencyCode & " New WithAvaAfter: " & WithAvaAfter, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pSecondAmtPercentage1 <> SecondAmtPercentage Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "SecondAmtPercentage", CStr(pSecondAmtPercentage1), mvarCurrencyCode & " Old SecondAmtPercentage: " & pSecondAmtPercentage1, CStr(SecondAmtPercentage), mvarCurrencyCode & " New SecondAmtPercentage: " & SecondAmtPercentage, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pLoanAvaAfter1 <> LoanAvaAfter Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "LoanAvaAfter", CStr(pLoanAvaAfter1), mvarCurrencyCode & " Old LoanAvaAfter: " & pLoanAvaAfter1, CStr(LoanAvaAfter), mvarCurrencyCode & " New LoanAvaAfter: " & LoanAvaAfter, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If
                    If pSecondWithAvaAfter1 <> SecondWithAvaAfter Then
                        Mode = True
                        .AddChanges(mvarCompID, intVoucherNo, "ppfcontrol", "SecondWithAvaAfter", CStr(pSecondWithAvaAfter1), mvarCurrencyCode & " Old SecondWithAvaAfter: " & pSecondWithAvaAfter1, CStr(SecondWithAvaAfter), mvarCurrencyCode & " New SecondWithAvaAfter: " & SecondWithAvaAfter, 0, 0, dtOpDate, Operator_Renamed, 0, 0, 0, DBNull.Value, intNumCode, 0, Val(CStr(mvarModuleID)), Nothing)
                    End If

                End With
            End With

        Catch excExcep As Exception
            Throw LANVOVEXError(excExcep, cFunName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Checks eight settings and gathers a message for every failing one instead of stopping at the
    ''' first. The currency, tenures, penalty and later loan and withdrawal fields are not checked.
    ''' </summary>
    Public Function IsValid() As Boolean
        Const cFunName As String = "IsValid"
        Try
            ' Cleared first, so messages from an earlier call never carry over.
            ErrorStr = ""
            IsValid = True
            ' Only exactly zero fails. Negative values, or a minimum above the maximum, pass. The
            ' check reads the backing fields, which hold the same values as the properties.
            If mvarMinDepositAmt = 0 Then
                ' Each failure appends its text and a line break. For example, MinDepositAmt and
                ' InterestRate both at 0 give the texts for Msg1250 and Msg1253 on two lines, and
                ' IsValid returns False.
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1250") & vbCrLf
                IsValid = False
            End If
            If mvarMaxDepositAmt = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1251") & vbCrLf
                IsValid = False
            End If
            If mvarAmtMultipleof = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1252") & vbCrLf
                IsValid = False
            End If
            If mvarInterestRate = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1253") & vbCrLf
                IsValid = False
            End If
            If mvarMinInstYear = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1254") & vbCrLf
                IsValid = False
            End If
            If mvarMaxInstYear = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1255") & vbCrLf
                IsValid = False
            End If
            If mvarLoanAmtPercentage = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1256") & vbCrLf
                IsValid = False
            End If
            If mvarWithdrawAmtPercentage = 0 Then
                ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg1257") & vbCrLf
                IsValid = False
            End If
        Catch excExcep As Exception
            Throw LANVOVEXError(excExcep, cFunName, g_modName)
        End Try
    End Function

End Class
