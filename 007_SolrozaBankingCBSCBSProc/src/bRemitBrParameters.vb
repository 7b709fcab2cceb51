' Loads, edits and saves one remittance-parameter row for a branch, remittance type and account,
' and keeps the database row in a DataTable between calls. GetRecord fetches the row through the
' CBSData data class and copies its columns into private fields with FillProperties. Callers then
' set properties and call InsertUpdateRecord, which copies the fields back into row 0 with FillRs
' and hands the table back to the data class. On an edit, RecordChanges first compares the
' still-unchanged row 0 with the property values and writes one history entry per differing
' column, all under one batch number; an insert writes a single summary entry instead.
' Instrument-number lookups and duplicate checks pass straight through to the data class.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Transactions

Partial Public Class bRemitBrParameters
    Inherits BusinessCommon
    ''' <summary>
    ''' bRemitBrParameters holds one RemitBrParameters row, keyed by branch, remittance type and
    ''' account. It loads the row, writes it back, and logs every field changed on edit to the
    ''' change history. Every method rethrows through LANVOVEXError with its own name and this module
    ''' name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRemitBrParameters"
    Private mvarBranchCode As Integer
    Private mvarRemitType As Integer
    ''' <summary>
    ''' The account code is held as a Double, is part of the row's key together with the branch and
    ''' type, and FillRs writes it back exactly as it is, even when it is zero.
    ''' </summary>
    Private mvarAccountCode As Double
    Private mvarAlpahSeriesEntry As Short
    Private mvarInstrumentNumber As Integer
    Private mvarInstrumentAlpha As String
    Private mvarAdviceAlpha As String
    Private mvarAdviceNumber As Integer
    Private mvarMinIssueAmount As Decimal
    Private mvarMaxIssueAmount As Decimal
    ''' <summary>
    ''' Date fields are typed Object so that they can hold either a date or DBNull.Value, which is
    ''' what FillProperties stores when the column is null.
    ''' </summary>
    Private mvarPreviousSoldDate As Object
    Private mvarPreviousPaidDate As Object
    Private mvarPreviousSoldSummation As Decimal
    Private mvarPreviousPaidSummation As Decimal
    Private mvarSoldDate As Object
    Private mvarPaidDate As Object
    Private mvarSoldSummation As Decimal
    Private mvarPaidSummation As Decimal
    Private mvarMaxAmountCashIssue As Decimal
    Private mvarMaxAmountCashWithdraw As Decimal
    Private mvarCommencementDate As Object
    Private mvarProtectionNo As Integer
    Private mvarHOOpeningBal As Decimal
    Private mvarHOClosingBal As Decimal
    Private mvarBalanceDate As Object
    Private mvarPRTFileName As String
    Private mvarBrInstrIssueAmount As Decimal
    Private mvarAskInstruNoWhileEntry As Short
    Private mvarNoCorrectionAfterPrint As Short
    Private mvarAllowIssueSameBranch As Short
    Private mvarAllowFewDetails As Short
    ''' <summary>
    ''' Table returned by the data class's GetRecord. Only Rows(0) is ever read or written, and it
    ''' stays loaded between GetRecord and InsertUpdateRecord, so an update writes over the row that
    ''' was loaded.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Working reference to the row being filled; InsertUpdateRecord points it at the new row or at
    ''' Rows(0), and FillRs sets it to Rows(0) again before writing.
    ''' </summary>
    Private dr As DataRow
    ''' <summary>
    ''' Set to True by RecordChanges for each column it finds changed; no method in this class sets
    ''' it back to False.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Batch number shared by every history entry from one RecordChanges call; each call overwrites
    ''' it with a fresh number.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' LastCorrectionOpr and CorrectedNode are passed unchanged into every change-history call, and
    ''' nothing in this class assigns them, so callers set them before saving.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Backing field is a Double while the PayAbleGLAcNo property is Decimal, so each get and set
    ''' converts between the two types.
    ''' </summary>
    Private mvarPayAbleGLAcNo As Double
    Public AddEdit As Enums.EnumClass.AcAddEditEnum

    ''' <summary>
    ''' Part of the row key. Inside GetRecord this name refers to the ByRef parameter that shadows
    ''' it, not to this property.
    ''' </summary>
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode

        End Get
        Set(value As Integer)
            mvarBranchCode = value

        End Set
    End Property

    Public Property InstrumentAlpha() As String
        Get
            InstrumentAlpha = mvarInstrumentAlpha

        End Get
        Set(value As String)
            mvarInstrumentAlpha = value

        End Set
    End Property

    Public Property AdviceNumber() As Integer
        Get
            AdviceNumber = mvarAdviceNumber

        End Get
        Set(value As Integer)
            mvarAdviceNumber = value

        End Set
    End Property
    ''' <summary>
    ''' The property is Short over an Integer field. A column value from FillProperties that falls
    ''' outside the Short range throws OverflowException, which then surfaces wrapped by
    ''' LANVOVEXError.
    ''' </summary>
    Public Property RemitType() As Short
        Get
            RemitType = mvarRemitType

        End Get
        Set(value As Short)
            mvarRemitType = value

        End Set
    End Property
    Public Property AlpahSeriesEntry() As Short
        Get
            AlpahSeriesEntry = mvarAlpahSeriesEntry

        End Get
        Set(value As Short)
            mvarAlpahSeriesEntry = value

        End Set
    End Property

    Public Property InstrumentNumber() As Integer
        Get
            InstrumentNumber = mvarInstrumentNumber

        End Get
        Set(value As Integer)
            mvarInstrumentNumber = value

        End Set
    End Property

    Public Property AdviceAlpha() As String
        Get
            AdviceAlpha = mvarAdviceAlpha

        End Get
        Set(value As String)
            mvarAdviceAlpha = value

        End Set
    End Property

    Public Property MinIssueAmount() As Decimal
        Get
            MinIssueAmount = mvarMinIssueAmount

        End Get
        Set(value As Decimal)
            mvarMinIssueAmount = value

        End Set
    End Property


    Public Property MaxIssueAmount() As Decimal
        Get
            MaxIssueAmount = mvarMaxIssueAmount

        End Get
        Set(value As Decimal)
            mvarMaxIssueAmount = value

        End Set
    End Property


    ''' <summary>
    ''' PreviousSoldDate may hold DBNull.Value after a load; RecordChanges only compares it when
    ''' both the stored value and this one pass IsDateNull as not null.
    ''' </summary>
    Public Property PreviousSoldDate() As Object
        Get
            PreviousSoldDate = mvarPreviousSoldDate

        End Get
        Set(value As Object)
            mvarPreviousSoldDate = value

        End Set
    End Property


    Public Property PreviousPaidDate() As Object
        Get
            PreviousPaidDate = mvarPreviousPaidDate

        End Get
        Set(value As Object)
            mvarPreviousPaidDate = value

        End Set
    End Property


    Public Property PreviousSoldSummation() As Decimal
        Get
            PreviousSoldSummation = mvarPreviousSoldSummation

        End Get
        Set(value As Decimal)
            mvarPreviousSoldSummation = value

        End Set
    End Property


    Public Property PreviousPaidSummation() As Decimal
        Get
            PreviousPaidSummation = mvarPreviousPaidSummation

        End Get
        Set(value As Decimal)
            mvarPreviousPaidSummation = value

        End Set
    End Property

    ''' <summary>
    ''' Like the other Object dates, SoldDate can carry DBNull.Value from the database straight
    ''' through to FillRs, which writes it back as null.
    ''' </summary>
    Public Property SoldDate() As Object
        Get
            SoldDate = mvarSoldDate

        End Get
        Set(value As Object)
            mvarSoldDate = value

        End Set
    End Property


    Public Property PaidDate() As Object
        Get
            PaidDate = mvarPaidDate

        End Get
        Set(value As Object)
            mvarPaidDate = value

        End Set
    End Property

    Public Property SoldSummation() As Decimal
        Get
            SoldSummation = mvarSoldSummation

        End Get
        Set(value As Decimal)
            mvarSoldSummation = value

        End Set
    End Property


    Public Property PaidSummation() As Decimal
        Get
            PaidSummation = mvarPaidSummation

        End Get
        Set(value As Decimal)
            mvarPaidSummation = value

        End Set
    End Property


    Public Property MaxAmountCashIssue() As Decimal
        Get
            MaxAmountCashIssue = mvarMaxAmountCashIssue

        End Get
        Set(value As Decimal)
            mvarMaxAmountCashIssue = value

        End Set
    End Property


    Public Property MaxAmountCashWithdraw() As Decimal
        Get
            MaxAmountCashWithdraw = mvarMaxAmountCashWithdraw

        End Get
        Set(value As Decimal)
            mvarMaxAmountCashWithdraw = value

        End Set
    End Property


    Public Property CommencementDate() As Object
        Get
            CommencementDate = mvarCommencementDate

        End Get
        Set(value As Object)
            mvarCommencementDate = value

        End Set
    End Property


    Public Property ProtectionNo() As Integer
        Get
            ProtectionNo = mvarProtectionNo

        End Get
        Set(value As Integer)
            mvarProtectionNo = value

        End Set
    End Property


    Public Property HOOpeningBal() As Decimal
        Get
            HOOpeningBal = mvarHOOpeningBal

        End Get
        Set(value As Decimal)
            mvarHOOpeningBal = value

        End Set
    End Property


    Public Property HOClosingBal() As Decimal
        Get
            HOClosingBal = mvarHOClosingBal

        End Get
        Set(value As Decimal)
            mvarHOClosingBal = value

        End Set
    End Property


    Public Property BalanceDate() As Object
        Get
            BalanceDate = mvarBalanceDate

        End Get
        Set(value As Object)
            mvarBalanceDate = value

        End Set
    End Property


    ''' <summary>
    ''' Used as the account part of the key when InsertUpdateRecord reloads the row, so it must be
    ''' set before an insert.
    ''' </summary>
    Public Property AccountCode() As Double
        Get
            AccountCode = mvarAccountCode
        End Get
        Set(value As Double)
            mvarAccountCode = value
        End Set
    End Property

    Public Property PRTFileName() As String
        Get
            PRTFileName = mvarPRTFileName
        End Get
        Set(ByVal Value As String)
            mvarPRTFileName = Value
        End Set
    End Property

    Public Property BrInstrIssueAmount() As Decimal
        Get
            BrInstrIssueAmount = mvarBrInstrIssueAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarBrInstrIssueAmount = Value
        End Set
    End Property

    Public Property AskInstruNoWhileEntry() As Short
        Get
            AskInstruNoWhileEntry = mvarAskInstruNoWhileEntry
        End Get
        Set(ByVal Value As Short)
            mvarAskInstruNoWhileEntry = Value
        End Set
    End Property

    Public Property NoCorrectionAfterPrint() As Short
        Get
            NoCorrectionAfterPrint = mvarNoCorrectionAfterPrint
        End Get
        Set(ByVal Value As Short)
            mvarNoCorrectionAfterPrint = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads the Double field as Decimal; FillRs and RecordChanges both use this property rather
    ''' than the field.
    ''' </summary>
    Public Property PayAbleGLAcNo() As Decimal
        Get
            PayAbleGLAcNo = mvarPayAbleGLAcNo
        End Get
        Set(ByVal Value As Decimal)
            mvarPayAbleGLAcNo = Value
        End Set
    End Property

    Public Property AllowIssueSameBranch() As Short
        Get
            AllowIssueSameBranch = mvarAllowIssueSameBranch
        End Get
        Set(ByVal Value As Short)
            mvarAllowIssueSameBranch = Value
        End Set
    End Property

    Public Property AllowFewDetails() As Short
        Get
            AllowFewDetails = mvarAllowFewDetails
        End Get
        Set(ByVal Value As Short)
            mvarAllowFewDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies every column of Rows(0) into the properties and replaces null columns with 0, an
    ''' empty string or DBNull.Value. Callers must make sure the table has at least one row, as
    ''' GetRecord does by checking Rows.Count first.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                ' The column is turned into a string and then, because Option Strict is Off,
                ' implicitly converted to Integer, so a stored value of 12 becomes "12" and then
                ' 12 again.
                BranchCode = VB.IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode").ToString())
                ' VB.IIf returns Object and evaluates both branches. Option Strict Off allows the
                ' implicit conversion to the Short property, and a value that cannot convert
                ' throws at run time.
                RemitType = VB.IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
                AccountCode = VB.IIf(IsDBNull(.Rows(0).Item("AccountCode")), 0, .Rows(0).Item("AccountCode"))
                AlpahSeriesEntry = VB.IIf(IsDBNull(.Rows(0).Item("AlpahSeriesEntry")), 0, .Rows(0).Item("AlpahSeriesEntry"))
                InstrumentNumber = VB.IIf(IsDBNull(.Rows(0).Item("InstrumentNumber")), 0, .Rows(0).Item("InstrumentNumber"))
                InstrumentAlpha = VB.IIf(IsDBNull(.Rows(0).Item("InstrumentAlpha")), "", .Rows(0).Item("InstrumentAlpha").ToString())
                AdviceAlpha = VB.IIf(IsDBNull(.Rows(0).Item("AdviceAlpha")), "", .Rows(0).Item("AdviceAlpha"))
                AdviceNumber = VB.IIf(IsDBNull(.Rows(0).Item("AdviceNumber")), 0, .Rows(0).Item("AdviceNumber"))
                MinIssueAmount = VB.IIf(IsDBNull(.Rows(0).Item("MinIssueAmount")), 0, .Rows(0).Item("MinIssueAmount"))
                MaxIssueAmount = VB.IIf(IsDBNull(.Rows(0).Item("MaxIssueAmount")), 0, .Rows(0).Item("MaxIssueAmount"))
                ' Null dates are kept as DBNull.Value rather than Nothing, so FillRs's IsNothing
                ' test is False for them and DBNull.Value is written back through its else branch.
                PreviousSoldDate = VB.IIf(IsDBNull(.Rows(0).Item("PreviousSoldDate")), DBNull.Value, .Rows(0).Item("PreviousSoldDate"))
                PreviousPaidDate = VB.IIf(IsDBNull(.Rows(0).Item("PreviousPaidDate")), DBNull.Value, .Rows(0).Item("PreviousPaidDate"))
                PreviousSoldSummation = VB.IIf(IsDBNull(.Rows(0).Item("PreviousSoldSummation")), 0, .Rows(0).Item("PreviousSoldSummation"))
                PreviousPaidSummation = VB.IIf(IsDBNull(.Rows(0).Item("PreviousPaidSummation")), 0, .Rows(0).Item("PreviousPaidSummation"))
                SoldDate = VB.IIf(IsDBNull(.Rows(0).Item("SoldDate")), DBNull.Value, .Rows(0).Item("SoldDate"))
                PaidDate = VB.IIf(IsDBNull(.Rows(0).Item("PaidDate")), DBNull.Value, .Rows(0).Item("PaidDate"))
                SoldSummation = VB.IIf(IsDBNull(.Rows(0).Item("SoldSummation")), 0, .Rows(0).Item("SoldSummation"))
                PaidSummation = VB.IIf(IsDBNull(.Rows(0).Item("PaidSummation")), 0, .Rows(0).Item("PaidSummation"))
                MaxAmountCashIssue = VB.IIf(IsDBNull(.Rows(0).Item("MaxAmountCashIssue")), 0, .Rows(0).Item("MaxAmountCashIssue"))
                MaxAmountCashWithdraw = VB.IIf(IsDBNull(.Rows(0).Item("MaxAmountCashWithdraw")), 0, .Rows(0).Item("MaxAmountCashWithdraw"))
                CommencementDate = VB.IIf(IsDBNull(.Rows(0).Item("CommencementDate")), DBNull.Value, .Rows(0).Item("CommencementDate"))
                ProtectionNo = VB.IIf(IsDBNull(.Rows(0).Item("ProtectionNo")), 0, .Rows(0).Item("ProtectionNo"))
                HOOpeningBal = VB.IIf(IsDBNull(.Rows(0).Item("HOOpeningBal")), 0, .Rows(0).Item("HOOpeningBal"))
                HOClosingBal = VB.IIf(IsDBNull(.Rows(0).Item("HOClosingBal")), 0, .Rows(0).Item("HOClosingBal"))
                BalanceDate = VB.IIf(IsDBNull(.Rows(0).Item("BalanceDate")), DBNull.Value, .Rows(0).Item("BalanceDate"))
                ' A null file name becomes an empty string here, and FillRs turns an empty string
                ' back into a null column.
                PRTFileName = VB.IIf(IsDBNull(.Rows(0).Item("PRTFileName")), "", .Rows(0).Item("PRTFileName"))
                BrInstrIssueAmount = VB.IIf(IsDBNull(.Rows(0).Item("BrInstrIssueAmount")), 0, .Rows(0).Item("BrInstrIssueAmount"))
                AskInstruNoWhileEntry = VB.IIf(IsDBNull(.Rows(0).Item("AskInstruNoWhileEntry")), 0, .Rows(0).Item("AskInstruNoWhileEntry"))
                NoCorrectionAfterPrint = VB.IIf(IsDBNull(.Rows(0).Item("NoCorrectionAfterPrint")), 0, .Rows(0).Item("NoCorrectionAfterPrint"))
                PayAbleGLAcNo = VB.IIf(IsDBNull(.Rows(0).Item("PayAbleGLAcNo")), 0, .Rows(0).Item("PayAbleGLAcNo"))
                AllowIssueSameBranch = VB.IIf(IsDBNull(.Rows(0).Item("AllowIssueSameBranch")), 0, .Rows(0).Item("AllowIssueSameBranch"))
                AllowFewDetails = VB.IIf(IsDBNull(.Rows(0).Item("AllowFewDetails")), 0, .Rows(0).Item("AllowFewDetails"))
            End With

        Catch ex As Exception
            ' Any conversion or missing-column error is rethrown tagged with this method's name.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0). Most numeric and string fields map zero or an empty
    ''' string to DBNull.Value, which mirrors FillProperties, so a null column survives a load and
    ''' save unchanged.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' A branch code of zero is stored as null, not as 0.
            dr.Item("BranchCode") = VB.IIf(BranchCode = 0, DBNull.Value, BranchCode)
            ' Both branches give the same value, so the type column is never null and a type of
            ' zero is stored as 0.
            dr.Item("Type") = VB.IIf(RemitType = 0, 0, RemitType)
            dr.Item("AccountCode") = AccountCode
            dr.Item("AlpahSeriesEntry") = VB.IIf(AlpahSeriesEntry = 0, DBNull.Value, AlpahSeriesEntry)
            dr.Item("InstrumentAlpha") = VB.IIf(InstrumentAlpha = "", DBNull.Value, InstrumentAlpha)
            dr.Item("InstrumentNumber") = VB.IIf(InstrumentNumber = 0, DBNull.Value, InstrumentNumber)
            dr.Item("AdviceAlpha") = VB.IIf(AdviceAlpha = "", DBNull.Value, AdviceAlpha)
            dr.Item("AdviceNumber") = VB.IIf(AdviceNumber = 0, DBNull.Value, AdviceNumber)
            ' For example, a MinIssueAmount of 0 is stored as null and reloads as 0 again. After a
            ' round trip a stored 0 and a stored null cannot be told apart.
            dr.Item("MinIssueAmount") = VB.IIf(MinIssueAmount = 0, DBNull.Value, MinIssueAmount)
            dr.Item("MaxIssueAmount") = VB.IIf(MaxIssueAmount = 0, DBNull.Value, MaxIssueAmount)
            ' IsNothing is True only for Nothing. Both Nothing and a DBNull.Value carried over
            ' from FillProperties therefore end up as a null column.
            dr.Item("PreviousSoldDate") = VB.IIf(IsNothing(PreviousSoldDate), DBNull.Value, PreviousSoldDate)
            dr.Item("PreviousPaidDate") = VB.IIf(IsNothing(PreviousPaidDate), DBNull.Value, PreviousPaidDate)
            dr.Item("PreviousSoldSummation") = VB.IIf(PreviousSoldSummation = 0, DBNull.Value, PreviousSoldSummation)
            dr.Item("PreviousPaidSummation") = VB.IIf(PreviousPaidSummation = 0, DBNull.Value, PreviousPaidSummation)
            dr.Item("SoldDate") = VB.IIf(IsNothing(SoldDate), DBNull.Value, SoldDate)
            dr.Item("PaidDate") = VB.IIf(IsNothing(PaidDate), DBNull.Value, PaidDate)
            dr.Item("SoldSummation") = VB.IIf(SoldSummation = 0, DBNull.Value, SoldSummation)
            dr.Item("PaidSummation") = VB.IIf(PaidSummation = 0, DBNull.Value, PaidSummation)
            dr.Item("MaxAmountCashIssue") = VB.IIf(MaxAmountCashIssue = 0, DBNull.Value, MaxAmountCashIssue)
            dr.Item("MaxAmountCashWithdraw") = VB.IIf(MaxAmountCashWithdraw = 0, DBNull.Value, MaxAmountCashWithdraw)
            dr.Item("CommencementDate") = VB.IIf(IsNothing(CommencementDate), DBNull.Value, CommencementDate)
            dr.Item("ProtectionNo") = VB.IIf(ProtectionNo = 0, DBNull.Value, ProtectionNo)
            dr.Item("HOOpeningBal") = VB.IIf(HOOpeningBal = 0, DBNull.Value, HOOpeningBal)
            dr.Item("HOClosingBal") = VB.IIf(HOClosingBal = 0, DBNull.Value, HOClosingBal)
            dr.Item("BalanceDate") = VB.IIf(IsNothing(BalanceDate), DBNull.Value, BalanceDate)
            ' An empty file name is stored as null, in the same way as the alpha fields above.
            dr.Item("PRTFileName") = VB.IIf(PRTFileName = "", DBNull.Value, PRTFileName)
            ' The last six columns are written from the fields directly, with no zero-to-null
            ' mapping, so a value of 0 is stored as 0.
            dr.Item("BrInstrIssueAmount") = mvarBrInstrIssueAmount
            dr.Item("AskInstruNoWhileEntry") = mvarAskInstruNoWhileEntry
            dr.Item("NoCorrectionAfterPrint") = mvarNoCorrectionAfterPrint
            ' The Double backing field is converted to Decimal by the property before it is
            ' stored.
            dr.Item("PayAbleGLAcNo") = PayAbleGLAcNo
            dr.Item("AllowIssueSameBranch") = mvarAllowIssueSameBranch
            dr.Item("AllowFewDetails") = mvarAllowFewDetails

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data class finds a row, and then fills every property from it. On
    ''' a miss it returns False, leaves the properties as they were and leaves rsMain holding an
    ''' empty table. A save after a miss must therefore use Insert mode, because only that path
    ''' reloads the table, and the update path reads Rows(0).
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, ByVal RemitType As Enums.EnumClass.RemittanceParam, ByVal Acno As Double) As Boolean
        Try
            ' A new data object is created for each call, and Nothing is passed as the fourth
            ' argument.
            rsMain = New CBSData.dRemitBrParameters().GetRecord(BranchCode, RemitType, Acno, Nothing)
            ' Checking Count first keeps FillProperties from reading Rows(0) of an empty table.
            If Not rsMain.Rows.Count = 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values. Insert mode adds a new row and logs one summary history
    ''' entry. Any other mode logs a per-column history of changes against the loaded row and then
    ''' overwrites it. Returns whatever the data class's InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        'This Function Inserts/Updates the Record

        Dim objData As CBSData.dRemitBrParameters
        Dim Ret As Boolean
        Try
            objData = New CBSData.dRemitBrParameters
            ' The table is reloaded from the current BranchCode, RemitType and AccountCode
            ' properties when nothing has been loaded yet, and on every insert. An update after
            ' GetRecord therefore works on the row GetRecord fetched.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = objData.GetRecord(BranchCode, RemitType, AccountCode, Nothing)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The new row comes from the table's own schema, so it has every column that
                ' FillRs writes.
                dr = rsMain.NewRow()
                ' The added row is placed at Rows(0), which is the row FillRs fills.
                rsMain.Rows.InsertAt(dr, 0)
            Else
                ' RecordChanges has to run before FillRs, because it reads the old values from
                ' Rows(0) and FillRs then overwrites them. In the other order, old and new would
                ' always match and no history would be written.
                RecordChanges()
                ' If the table is empty here, this throws and nothing is saved; the error surfaces
                ' wrapped by LANVOVEXError.
                dr = rsMain.Rows(0)
            End If
            ' Copies every property into the chosen row, which is Rows(0) on both paths.
            FillRs()
            ' The whole table is handed to the data class. On insert it may also hold a row that
            ' was already fetched for the same key, placed behind the new row at index 0.
            Ret = objData.InsertUpdateRecord(rsMain)
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Only insert writes this single entry, and it does not depend on Ret; only an
                ' exception during the save skips it. The new key is recorded in the text as
                ' branch-type-account.
                ADDChangeHistory(BranchCode, "RemitBrParameters", "BranchCode", CStr(BranchCode), "New RemitType and Account for Branch " & BranchCode & "-" & RemitType & "-" & mvarAccountCode, mvarAccountCode, RemitType, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, RemitType, 0, Nothing, Nothing, 0)
            End If
            objData = Nothing

            ' Ret is False unless the data class reports success.
            InsertUpdateRecord = Ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function SaveAll()

        Try

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data class with a new instance, so the next number depends
    ''' only on what is stored at the time of the call.
    ''' </summary>
    Public Function GetNextInstrumentNo(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pRmType As Enums.EnumClass.RemittanceParam) As Integer

        Try
            ' The account and type arguments are passed in the order the data class takes them,
            ' which differs from this method's parameter order.
            Return New CBSData.dRemitBrParameters().GetNextInstrumentNo(pBranchCode, pAcNo, pRmType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextInstrumentNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the instrument number, branch, sub-transaction code and account through to the data
    ''' class and returns its answer unchanged.
    ''' </summary>
    Public Function CheckInstrumentNumberDuplicate(ByVal pInstrNo As Long, ByVal pBranchCode As Integer, ByVal SubTrCode As String, ByVal pAcno As Double) As Boolean

        Try
            Return New CBSData.dRemitBrParameters().CheckInstrumentNumberDuplicate(pInstrNo, pBranchCode, SubTrCode, pAcno, "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextInstrumentNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Compares each column of the loaded Rows(0) with the matching property and, for every
    ''' difference, adds one history entry carrying the old and new raw values, old and new text,
    ''' and the account, type, working date, operator and node. All entries share one batch number
    ''' and one working date.
    ''' </summary>
    Private Sub RecordChanges()
        Dim rs As DataTable
        Dim lngBranchCodeOld As Integer
        Dim intRemitTypeOld As Integer
        Dim dblAcNoOld As Double
        Dim intAlHasriesEntryOld As Short
        Dim lngInstrumentNumberOld As Integer
        Dim strAlphaOld As String
        Dim strAdviceAlpha As String
        Dim lngAdviceNoOld As Integer
        Dim curMinIssueAmountOld As Decimal
        Dim curMaxIssueAmountOld As Decimal
        Dim curAmtCshRcvdOld As Decimal
        Dim curAmtCshPaidOld As Decimal
        Dim curMaxAmountCashIssueOld As Decimal
        Dim curMaxAmountCashWithdrawOld As Decimal
        Dim dCommDateOld As Object
        Dim lngProtectionNo As Integer
        Dim curOpnBalOld As Decimal
        Dim curClsBalOld As Decimal
        Dim varBalDateOld As Object
        Dim curCshRcvdOld As Decimal
        Dim pCshPaidOld As Decimal
        Dim varPrevRcvdDateOld As Object
        Dim varPrevPaidDateOld As Object
        Dim varDateRecvOld As Object
        Dim varPaidDateOld As Object
        Dim strPRTFileNameOld As String
        Dim curBrInstrIssueAmount As Decimal
        Dim asknumber, PaytoBranchChange, BranchBalLimit As Short
        Dim payglchng As Double
        Dim isafchng As Short

        Try

            Dim pDate As Object
            Dim i As Short

            i = 1
            ' The branch's working date is fetched once and stamped on every entry from this call.
            pDate = FetchWorkingDate(BranchCode)
            ' A batch number is drawn on every call, even when no column turns out to differ.
            iBatchID = GetCorrectionBatchID()
            ' rs is the same table as rsMain, not a copy, so it still holds the values that were
            ' loaded before FillRs runs.
            rs = rsMain
            With rs
                ' Old values are read with the same null defaults as FillProperties. A null column
                ' therefore compares as 0 or an empty string, and a property left at its default
                ' counts as unchanged.
                lngBranchCodeOld = VB.IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode").ToString())
                intRemitTypeOld = VB.IIf(IsDBNull(.Rows(0).Item("Type")), 0, .Rows(0).Item("Type"))
                dblAcNoOld = VB.IIf(IsDBNull(.Rows(0).Item("AccountCode")), 0, .Rows(0).Item("AccountCode"))
                intAlHasriesEntryOld = VB.IIf(IsDBNull(.Rows(0).Item("AlpahSeriesEntry")), 0, .Rows(0).Item("AlpahSeriesEntry"))
                lngInstrumentNumberOld = VB.IIf(IsDBNull(.Rows(0).Item("InstrumentNumber")), 0, .Rows(0).Item("InstrumentNumber"))
                strAlphaOld = VB.IIf(IsDBNull(.Rows(0).Item("InstrumentAlpha")), "", .Rows(0).Item("InstrumentAlpha").ToString())
                strAdviceAlpha = VB.IIf(IsDBNull(.Rows(0).Item("AdviceAlpha")), "", .Rows(0).Item("AdviceAlpha"))
                lngAdviceNoOld = VB.IIf(IsDBNull(.Rows(0).Item("AdviceNumber")), 0, .Rows(0).Item("AdviceNumber"))
                curMinIssueAmountOld = VB.IIf(IsDBNull(.Rows(0).Item("MinIssueAmount")), 0, .Rows(0).Item("MinIssueAmount"))
                curMaxIssueAmountOld = VB.IIf(IsDBNull(.Rows(0).Item("MaxIssueAmount")), 0, .Rows(0).Item("MaxIssueAmount"))
                varPrevRcvdDateOld = VB.IIf(IsDBNull(.Rows(0).Item("PreviousSoldDate")), DBNull.Value, .Rows(0).Item("PreviousSoldDate"))
                varPrevPaidDateOld = VB.IIf(IsDBNull(.Rows(0).Item("PreviousPaidDate")), DBNull.Value, .Rows(0).Item("PreviousPaidDate"))
                pCshPaidOld = VB.IIf(IsDBNull(.Rows(0).Item("PreviousSoldSummation")), 0, .Rows(0).Item("PreviousSoldSummation"))
                curCshRcvdOld = VB.IIf(IsDBNull(.Rows(0).Item("PreviousPaidSummation")), 0, .Rows(0).Item("PreviousPaidSummation"))
                varDateRecvOld = VB.IIf(IsDBNull(.Rows(0).Item("SoldDate")), DBNull.Value, .Rows(0).Item("SoldDate"))
                varPaidDateOld = VB.IIf(IsDBNull(.Rows(0).Item("PaidDate")), DBNull.Value, .Rows(0).Item("PaidDate"))
                curAmtCshRcvdOld = VB.IIf(IsDBNull(.Rows(0).Item("SoldSummation")), 0, .Rows(0).Item("SoldSummation"))
                curAmtCshPaidOld = VB.IIf(IsDBNull(.Rows(0).Item("PaidSummation")), 0, .Rows(0).Item("PaidSummation"))
                curMaxAmountCashIssueOld = VB.IIf(IsDBNull(.Rows(0).Item("MaxAmountCashIssue")), 0, .Rows(0).Item("MaxAmountCashIssue"))
                curMaxAmountCashWithdrawOld = VB.IIf(IsDBNull(.Rows(0).Item("MaxAmountCashWithdraw")), 0, .Rows(0).Item("MaxAmountCashWithdraw"))
                dCommDateOld = VB.IIf(IsDBNull(.Rows(0).Item("CommencementDate")), DBNull.Value, .Rows(0).Item("CommencementDate"))
                lngProtectionNo = VB.IIf(IsDBNull(.Rows(0).Item("ProtectionNo")), 0, .Rows(0).Item("ProtectionNo"))
                curOpnBalOld = VB.IIf(IsDBNull(.Rows(0).Item("HOOpeningBal")), 0, .Rows(0).Item("HOOpeningBal"))
                curClsBalOld = VB.IIf(IsDBNull(.Rows(0).Item("HOClosingBal")), 0, .Rows(0).Item("HOClosingBal"))
                varBalDateOld = VB.IIf(IsDBNull(.Rows(0).Item("BalanceDate")), DBNull.Value, .Rows(0).Item("BalanceDate"))
                strPRTFileNameOld = VB.IIf(IsDBNull(.Rows(0).Item("PRTFileName")), "", .Rows(0).Item("PRTFileName"))
                curBrInstrIssueAmount = VB.IIf(IsDBNull(.Rows(0).Item("BrInstrIssueAmount")), 0, .Rows(0).Item("BrInstrIssueAmount"))
                asknumber = VB.IIf(IsDBNull(.Rows(0).Item("AskInstruNoWhileEntry")), 0, .Rows(0).Item("AskInstruNoWhileEntry"))
                isafchng = VB.IIf(IsDBNull(.Rows(0).Item("NoCorrectionAfterPrint")), 0, .Rows(0).Item("NoCorrectionAfterPrint"))
                payglchng = VB.IIf(IsDBNull(.Rows(0).Item("PayAbleGLAcNo")), 0, .Rows(0).Item("PayAbleGLAcNo"))
                PaytoBranchChange = VB.IIf(IsDBNull(.Rows(0).Item("AllowIssueSameBranch")), 0, .Rows(0).Item("AllowIssueSameBranch"))
                BranchBalLimit = VB.IIf(IsDBNull(.Rows(0).Item("AllowFewDetails")), 0, .Rows(0).Item("AllowFewDetails"))

                ' One history object collects every entry for this edit.
                Dim cc As New bChangeHistory()
                ' For example, a stored branch of 5 and a BranchCode property of 7 produce one
                ' entry with the texts "Old BranchCode : 5" and "New BranchCode : 7".
                If lngBranchCodeOld <> BranchCode Then
                    bDataChanged = True
                    ' The argument pattern here repeats in each block below: column name, old raw
                    ' value, old text, new raw value, new text, then the account and type as
                    ' context, followed by the working date and the operator, node and type
                    ' values.
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "BranchCode", lngBranchCodeOld, "Old BranchCode : " & lngBranchCodeOld, BranchCode, "New BranchCode : " & BranchCode, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                End If

                If intRemitTypeOld <> mvarRemitType Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "Type", intRemitTypeOld, "Old RemitType : " & intRemitTypeOld, mvarRemitType, "New RemitType : " & mvarRemitType, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If dblAcNoOld <> mvarAccountCode Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AccountCode", dblAcNoOld, "Old AccountCode : " & dblAcNoOld, mvarAccountCode, "New AccountCode : " & mvarAccountCode, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If intAlHasriesEntryOld <> mvarAlpahSeriesEntry Then
                    bDataChanged = True
                    ' This column's old and new values are passed as strings, while most other
                    ' columns pass their raw values.
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AlpahSeriesEntry", CStr(intAlHasriesEntryOld), "Old AlpahSeriesEntry : " & intAlHasriesEntryOld, CStr(mvarAlpahSeriesEntry), "New AlpahSeriesEntry : " & mvarAlpahSeriesEntry, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If lngInstrumentNumberOld <> mvarInstrumentNumber Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "InstrumentNumber", lngInstrumentNumberOld, "Old InstrumentNumber : " & lngInstrumentNumberOld, mvarInstrumentNumber, "New InstrumentNumber : " & mvarInstrumentNumber, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If strAlphaOld <> mvarInstrumentAlpha Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "InstrumentAlpha", strAlphaOld, "Old InstrumentAlpha : " & strAlphaOld, mvarInstrumentAlpha, "New InstrumentAlpha : " & mvarInstrumentAlpha, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If strAdviceAlpha <> mvarAdviceAlpha Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AdviceAlpha", strAdviceAlpha, "Old AdviceAlpha : " & strAdviceAlpha, mvarAdviceAlpha, "New AdviceAlpha : " & mvarAdviceAlpha, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If lngAdviceNoOld <> mvarAdviceNumber Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AdviceNumber", lngAdviceNoOld, "Old AdviceNumber : " & lngAdviceNoOld, mvarAdviceNumber, "New AdviceNumber : " & mvarAdviceNumber, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                ' For example, a null stored MinIssueAmount reads as 0. A property value of 500
                ' then logs "Old MinIssueAmount : 0" and "New MinIssueAmount : 500".
                If curMinIssueAmountOld <> mvarMinIssueAmount Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "MinIssueAmount", curMinIssueAmountOld, "Old MinIssueAmount : " & curMinIssueAmountOld, mvarMinIssueAmount, "New MinIssueAmount : " & mvarMinIssueAmount, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                End If

                If curMaxIssueAmountOld <> mvarMaxIssueAmount Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "MaxIssueAmount", curMaxIssueAmountOld, "Old MaxIssueAmount : " & curMaxIssueAmountOld, mvarMaxIssueAmount, "New MaxIssueAmount : " & mvarMaxIssueAmount, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                ' Dates are compared only when both the stored and the new value pass IsDateNull
                ' as not null. Setting a date where none was stored, or clearing one, adds no
                ' entry here, although FillRs still writes the new value.
                If Not IsDateNull(varPrevRcvdDateOld) AndAlso Not IsDateNull(mvarPreviousSoldDate) Then

                    ' With Option Strict Off, these Object values are compared late-bound at run
                    ' time.
                    If varPrevRcvdDateOld <> mvarPreviousSoldDate Then
                        bDataChanged = True
                        cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PreviousSoldDate", varPrevRcvdDateOld, "Old PreviousSoldDate : " & varPrevRcvdDateOld, mvarPreviousSoldDate, "New PreviousSoldDate : " & mvarPreviousSoldDate, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                    End If
                End If
                If Not IsDateNull(varPrevPaidDateOld) AndAlso Not IsDateNull(mvarPreviousPaidDate) Then
                    If varPrevPaidDateOld <> mvarPreviousPaidDate Then
                        bDataChanged = True
                        cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PreviousPaidDate", varPrevPaidDateOld, "Old PreviousPaidDate : " & varPrevPaidDateOld, mvarPreviousPaidDate, "New PreviousPaidDate : " & mvarPreviousPaidDate, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                    End If
                End If
                ' This column is compared against PreviousSoldSummation and logged under that
                ' column name.
                If pCshPaidOld <> mvarPreviousSoldSummation Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PreviousSoldSummation", pCshPaidOld, "Old PreviousSoldSummation : " & pCshPaidOld, mvarPreviousSoldSummation, "New PreviousSoldSummation : " & mvarPreviousSoldSummation, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If

                If curCshRcvdOld <> mvarPreviousPaidSummation Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PreviousPaidSummation", curCshRcvdOld, "Old PreviousPaidSummation : " & curCshRcvdOld, mvarPreviousPaidSummation, "New PreviousPaidSummation : " & mvarPreviousPaidSummation, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                ' Same both-not-null rule as the other date columns: an entry is written only when
                ' two real dates differ.
                If Not IsDateNull(varDateRecvOld) AndAlso Not IsDateNull(mvarSoldDate) Then

                    If varDateRecvOld <> mvarSoldDate Then
                        bDataChanged = True
                        cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "SoldDate", varDateRecvOld, "Old SoldDate : " & varDateRecvOld, mvarSoldDate, "New SoldDate : " & mvarSoldDate, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                    End If

                End If
                If Not IsDateNull(varPaidDateOld) AndAlso Not IsDateNull(mvarPaidDate) Then

                    If varPaidDateOld <> mvarPaidDate Then
                        bDataChanged = True
                        cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PaidDate", varPaidDateOld, "Old PaidDate : " & varPaidDateOld, mvarPaidDate, "New PaidDate : " & mvarPaidDate, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                    End If
                End If
                If curAmtCshRcvdOld <> mvarSoldSummation Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "SoldSummation", curAmtCshRcvdOld, "Old SoldSummation : " & curAmtCshRcvdOld, mvarSoldSummation, "New SoldSummation : " & mvarSoldSummation, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If curAmtCshPaidOld <> mvarPaidSummation Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PaidSummation", curAmtCshPaidOld, "Old PaidSummation : " & curAmtCshPaidOld, mvarPaidSummation, "New PaidSummation : " & mvarPaidSummation, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If curMaxAmountCashIssueOld <> mvarMaxAmountCashIssue Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "MaxAmountCashIssue", curMaxAmountCashIssueOld, "Old MaxAmountCashIssue : " & curMaxAmountCashIssueOld, mvarMaxAmountCashIssue, "New MaxAmountCashIssue : " & mvarMaxAmountCashIssue, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                End If
                If curMaxAmountCashWithdrawOld <> mvarMaxAmountCashWithdraw Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "MaxAmountCashWithdraw", curMaxAmountCashWithdrawOld, "Old MaxAmountCashWithdraw : " & curMaxAmountCashWithdrawOld, mvarMaxAmountCashWithdraw, "New MaxAmountCashWithdraw : " & mvarMaxAmountCashWithdraw, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If

                ' A commencement date that is set for the first time, or cleared, passes through
                ' this check without a history entry.
                If Not IsDateNull(dCommDateOld) AndAlso Not IsDateNull(mvarCommencementDate) Then
                    If dCommDateOld <> mvarCommencementDate Then
                        bDataChanged = True
                        cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "CommencementDate", dCommDateOld, "Old CommencementDate : " & dCommDateOld, mvarCommencementDate, "New CommencementDate : " & mvarCommencementDate, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                    End If
                End If

                If lngProtectionNo <> mvarProtectionNo Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "ProtectionNo", lngProtectionNo, "Old ProtectionNo : " & lngProtectionNo, mvarProtectionNo, "New ProtectionNo : " & mvarProtectionNo, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If curOpnBalOld <> mvarHOOpeningBal Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "HOOpeningBal", curOpnBalOld, "Old HOOpeningBal : " & curOpnBalOld, mvarHOOpeningBal, "New HOOpeningBal : " & mvarHOOpeningBal, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If curClsBalOld <> mvarHOClosingBal Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "HOClosingBal", curClsBalOld, "Old HOClosingBal : " & curClsBalOld, mvarHOClosingBal, "New HOClosingBal : " & mvarHOClosingBal, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If Not IsDateNull(varBalDateOld) AndAlso Not IsDateNull(mvarBalanceDate) Then
                    If varBalDateOld <> mvarBalanceDate Then
                        bDataChanged = True
                        cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "BalanceDate", varBalDateOld, "Old BalanceDate : " & varBalDateOld, mvarBalanceDate, "New BalanceDate : " & mvarBalanceDate, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)

                    End If
                End If
                ' A null stored file name reads as an empty string, so an empty property against a
                ' null column counts as unchanged.
                If strPRTFileNameOld <> mvarPRTFileName Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PRTFileName", strPRTFileNameOld, "Old PRTFileName : " & strPRTFileNameOld, mvarPRTFileName, "New PRTFileName : " & mvarPRTFileName, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If

                If curBrInstrIssueAmount <> mvarBrInstrIssueAmount Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "BrInstrIssueAmount", curBrInstrIssueAmount, "Old BrInstrIssueAmount : " & curBrInstrIssueAmount, mvarBrInstrIssueAmount, "New BrInstrIssueAmount : " & mvarBrInstrIssueAmount, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                ' The last six columns are read with zero defaults here, although FillRs stores
                ' them without a null mapping, so a null column and a 0 both compare as 0.
                If asknumber <> mvarAskInstruNoWhileEntry Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AskInstruNoWhileEntry", asknumber, "Old AskInstruNoWhileEntry : " & asknumber, mvarAskInstruNoWhileEntry, "New AskInstruNoWhileEntry : " & mvarAskInstruNoWhileEntry, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If isafchng <> mvarNoCorrectionAfterPrint Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "NoCorrectionAfterPrint", isafchng, "Old NoCorrectionAfterPrint : " & isafchng, mvarNoCorrectionAfterPrint, "New NoCorrectionAfterPrint : " & mvarNoCorrectionAfterPrint, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                ' The Double old value is compared with the Decimal property value.
                If payglchng <> PayAbleGLAcNo Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "PayAbleGLAcNo", payglchng, "Old PayAbleGLAcNo : " & payglchng, PayAbleGLAcNo, "New PayAbleGLAcNo : " & PayAbleGLAcNo, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                If PaytoBranchChange <> mvarAllowIssueSameBranch Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AllowIssueSameBranch", PaytoBranchChange, "Old AllowIssueSameBranch : " & PaytoBranchChange, mvarAllowIssueSameBranch, "New AllowIssueSameBranch : " & mvarAllowIssueSameBranch, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
                ' The old value for this column is held in BranchBalLimit and compared with the
                ' AllowFewDetails field.
                If BranchBalLimit <> mvarAllowFewDetails Then
                    bDataChanged = True
                    cc.AddChanges(BranchCode, iBatchID, "RemitBrParameters", "AllowFewDetails", BranchBalLimit, "Old AllowFewDetails : " & BranchBalLimit, mvarAllowFewDetails, "New AllowFewDetails : " & mvarAllowFewDetails, mvarAccountCode, mvarRemitType, pDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, RemitType, 0, 0, Nothing)
                End If
            End With
        Catch ex As Exception
            ' A failure anywhere, including fetching the working date or the batch number, stops
            ' the save before FillRs runs.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the next running number from the BatchIDs sequence. Each call consumes one number.
    ''' CInt throws OverflowException if the number exceeds the Integer range, and that error
    ''' surfaces wrapped by LANVOVEXError.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        ' A new running-numbers object is created for each call.
        Dim objrs As New bRunningNumbers()
        Try
            GetCorrectionBatchID = CInt(objrs.NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try

    End Function
End Class
