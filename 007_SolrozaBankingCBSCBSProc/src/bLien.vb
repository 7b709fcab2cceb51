' Business object for one lien row. It loads the row through dLien into the DataTable rsMain,
' copies the columns into properties with FillProperties, and writes them back with FillRs before
' dLien saves the table. IsValid, IsValidAccount and IsValidRefAcno load the lien account and the
' reference account through bAccounts, refuse unsuitable ones and work out ValidLienAmount, the
' bound the lien amount is checked against. InsertUpdateRecord saves entries with a pending
' Authorised value and logs edits through RecordChanges. Pass later clears that state, raising or
' lowering the account's freezing amount or the deposit's lien flag and posting charges; Reject
' deletes or restores the row. The private flags blnPass and blnReject are set only inside Pass
' and Reject, and while they are set InsertUpdateRecord neither logs changes nor re-marks the row
' as pending.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Public Class bLien
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed, with the method name, to LANVOVEXError in every Catch block of this
    ''' class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLien"
    ''' <summary>
    ''' The mvar fields back the public properties below. FillProperties loads them from row 0 of
    ''' rsMain and FillRs writes most of them back, so a new lien column needs an entry in both
    ''' methods.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcNo As Double 'local copy
    Private mvarDepositNumber As Short 'local copy
    ''' <summary>
    ''' The date fields are typed Object so that they can hold DBNull.Value, which FillProperties
    ''' assigns when the column is null.
    ''' </summary>
    Private mvarNotingDate As Object 'local copy
    Private mvarEffectiveDate As Object 'local copy
    Private mvarReferanceNumber As Short 'local copy
    Private mvarAmount As Decimal 'local copy
    Private mvarRemark As String 'local copy
    Private mvarIndicator As Short 'local copy
    Private mvarLienForAccount As Double 'local copy
    Private mvarNotingOpr As Integer 'local copy
    Private mvarNotingSpr As Integer 'local copy
    Private mvarCancelDate As Object 'local copy
    Private mvarCancelRemark As String 'local copy
    Private mvarCancelOpr As Integer 'local copy
    Private mvarCancelSpr As Integer 'local copy
    Private mvarCreatedOn As Object 'local copy
    Private mvarModifiedOn As Object 'local copy
    Private mvarFlag As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    ''' <summary>
    ''' Set only by IsValidAccount. It is reset to 0 at the start of each call, so it stays 0 when
    ''' that check fails early. IsValid compares Amount against it.
    ''' </summary>
    Private mvarValidLienAmount As Decimal
    ''' <summary>
    ''' These two names are filled by IsValidAccount and IsValidRefAcno, or by FillAcNameProperties
    ''' when the row comes from GetRecordAcno.
    ''' </summary>
    Private mvarAcnoName As String
    Private mvarLienForAcnoName As String
    ''' <summary>
    ''' The five account numbers pair with Per1 to Per5. Pass joins them into the deposit's interest
    ''' distribution string when the first account is nonzero.
    ''' </summary>
    Private mvarcrIntAcNo1 As Double
    Private mvarcrIntAcNo2 As Double
    Private mvarcrIntAcNo3 As Double
    Private mvarcrIntAcNo4 As Double
    Private mvarcrIntAcNo5 As Double
    Private mvarPer1 As Double
    Private mvarPer2 As Double
    Private mvarPer3 As Double
    Private mvarPer4 As Double
    Private mvarPer5 As Double

    ''' <summary>
    ''' Messages are terminated with "|". IsValid clears this field first and then appends, while
    ''' IsValidAccount and IsValidRefAcno assign it, so a failure in either of them replaces any
    ''' earlier text.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' These flags are true only while Pass or Reject is running. Pass and Reject reset both flags,
    ''' and the Finally of Pass clears them whatever happens. While they are set, InsertUpdateRecord
    ''' skips RecordChanges and does not set Authorised to 2.
    ''' </summary>
    Private blnPass As Boolean, blnReject As Boolean
    ''' <summary>
    ''' A value of Modify makes InsertUpdateRecord log field changes. It also makes IsValid check
    ''' only the increase over the old amount.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    ''' <summary>
    ''' The caller supplies this batch id for Pass and Reject. RecordChanges overwrites it with a
    ''' fresh number while it logs and then sets it back to 0.
    ''' </summary>
    Public CorrectionBatchNo As Integer
    Public NodeID As Integer
    Public CorrectionOpr As Integer
    Public CorrectionSpr As Integer
    Private mvarNotingPattern As String
    Private mvarNotingSubPattern As String
    Private mvarNotingCharges As Double
    ''' <summary>
    ''' Filled by IsValid only when NotingPattern and NotingSubPattern are both non-empty. Pass
    ''' posts NotingCharges, not this value.
    ''' </summary>
    Public CalcLienNotingChg As Double
    ''' <summary>
    ''' Filled by IsValidAccount or GetValidLienAmount. It holds the account's clear balance, or the
    ''' deposit's net payable or deposit amount.
    ''' </summary>
    Private mvarAcBalance As Decimal
    ''' <summary>
    ''' Snapshot of Amount taken by GetRecord. GetRecordAcno does not set it, so after that call it
    ''' keeps its previous value, which is 0 on a new object.
    ''' </summary>
    Private mvarOldLienAmt As Decimal
    Private mvarIntFromLien As Short
    ''' <summary>
    ''' The lien account's alpha code and currency are set by IsValidAccount, and the Ref pair by
    ''' IsValidRefAcno. IsValid refuses the lien when the two currencies differ.
    ''' </summary>
    Public LienAcAlpha As String
    Public LienAcCurrency As String
    Public RefAcAlpha As String
    Public RefAcCurrency As String
    ''' <summary>
    ''' IsValidAccount assigns this field when the account's branch differs from the login branch,
    ''' and IsValid appends to it. Nothing in this class clears it.
    ''' </summary>
    Public WarningMessage As String
    ''' <summary>
    ''' Clear balance of the reference account. IsValidRefAcno stores it only when that account
    ''' passes every check, and IsValid reads it to warn on cancellation.
    ''' </summary>
    Private crLienRefAcBalance As Decimal
    '==================================
    Private Const ROWDELIMINATOR = "|"
    Private Const COLUMNDELIMINATOR = "^"
    ''' <summary>
    ''' When True, an update through InsertUpdateRecord keeps the caller's Authorised value and logs
    ''' no changes.
    ''' </summary>
    Public blnIsCalledFromBGCancellation As Boolean = False
    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs, RecordChanges, Reject and the
    ''' save calls. Every method in this class reads or writes only row 0.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Row added to rsMain on the insert paths. It becomes row 0 only when rsMain held no rows
    ''' before it was added.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Key of the lien row. GetRecord loads by it, and after an insert it is read back from the
    ''' saved row.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal Value As Short)
            mvarDepositNumber = Value
        End Set
    End Property

    Public Property NotingDate() As Object
        Get
            NotingDate = mvarNotingDate
        End Get
        Set(ByVal Value As Object)
            mvarNotingDate = Value
        End Set
    End Property

    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property

    Public Property ReferanceNumber() As Short
        Get
            ReferanceNumber = mvarReferanceNumber
        End Get
        Set(ByVal Value As Short)
            mvarReferanceNumber = Value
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

    Public Property Remark() As String
        Get
            Remark = mvarRemark
        End Get
        Set(ByVal Value As String)
            mvarRemark = Value
        End Set
    End Property

    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Short)
            mvarIndicator = Value
        End Set
    End Property

    Public Property LienForAccount() As Double
        Get
            LienForAccount = mvarLienForAccount
        End Get
        Set(ByVal Value As Double)
            mvarLienForAccount = Value
        End Set
    End Property

    Public Property NotingOpr() As Integer
        Get
            NotingOpr = mvarNotingOpr
        End Get
        Set(ByVal Value As Integer)
            mvarNotingOpr = Value
        End Set
    End Property

    Public Property NotingSpr() As Integer
        Get
            NotingSpr = mvarNotingSpr
        End Get
        Set(ByVal Value As Integer)
            mvarNotingSpr = Value
        End Set
    End Property

    Public Property CancelDate() As Object
        Get
            CancelDate = mvarCancelDate
        End Get
        Set(ByVal Value As Object)
            mvarCancelDate = Value
        End Set
    End Property

    Public Property CancelRemark() As String
        Get
            CancelRemark = mvarCancelRemark
        End Get
        Set(ByVal Value As String)
            mvarCancelRemark = Value
        End Set
    End Property

    Public Property CancelOpr() As Integer
        Get
            CancelOpr = mvarCancelOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCancelOpr = Value
        End Set
    End Property

    Public Property CancelSpr() As Integer
        Get
            CancelSpr = mvarCancelSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCancelSpr = Value
        End Set
    End Property

    Public Property CreatedOn() As Object
        Get
            CreatedOn = mvarCreatedOn
        End Get
        Set(ByVal Value As Object)
            mvarCreatedOn = Value
        End Set
    End Property

    Public Property ModifiedOn() As Object
        Get
            ModifiedOn = mvarModifiedOn
        End Get
        Set(ByVal Value As Object)
            mvarModifiedOn = Value
        End Set
    End Property

    Public Property Flag() As Integer
        Get
            Flag = mvarFlag
        End Get
        Set(ByVal Value As Integer)
            mvarFlag = Value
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

    ''' <summary>
    ''' Read-only; IsValidAccount computes it (see there).
    ''' </summary>
    Public ReadOnly Property ValidLienAmount() As Decimal
        Get
            ValidLienAmount = mvarValidLienAmount
        End Get
    End Property

    Public ReadOnly Property AcnoName() As String
        Get
            AcnoName = mvarAcnoName
        End Get
    End Property

    Public ReadOnly Property LienForAcnoName() As String
        Get
            LienForAcnoName = mvarLienForAcnoName
        End Get
    End Property

    Public Property NotingPattern() As String
        Get
            NotingPattern = mvarNotingPattern
        End Get
        Set(ByVal Value As String)
            mvarNotingPattern = Value
        End Set
    End Property

    Public Property NotingSubPattern() As String
        Get
            NotingSubPattern = mvarNotingSubPattern
        End Get
        Set(ByVal Value As String)
            mvarNotingSubPattern = Value
        End Set
    End Property
    Public Property NotingCharges() As Decimal
        Get
            NotingCharges = mvarNotingCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarNotingCharges = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; filled by IsValidAccount and GetValidLienAmount.
    ''' </summary>
    Public ReadOnly Property AcBalance() As Decimal
        Get
            AcBalance = mvarAcBalance
        End Get
    End Property
    Public Property crIntAcNo1() As Double
        Get
            crIntAcNo1 = mvarcrIntAcNo1
        End Get
        Set(ByVal Value As Double)
            mvarcrIntAcNo1 = Value
        End Set
    End Property

    Public Property crIntAcNo2() As Double
        Get
            crIntAcNo2 = mvarcrIntAcNo2
        End Get
        Set(ByVal Value As Double)
            mvarcrIntAcNo2 = Value
        End Set
    End Property

    Public Property crIntAcNo3() As Double
        Get
            crIntAcNo3 = mvarcrIntAcNo3
        End Get
        Set(ByVal Value As Double)
            mvarcrIntAcNo3 = Value
        End Set
    End Property

    Public Property crIntAcNo4() As Double
        Get
            crIntAcNo4 = mvarcrIntAcNo4
        End Get
        Set(ByVal Value As Double)
            mvarcrIntAcNo4 = Value
        End Set
    End Property

    Public Property crIntAcNo5() As Double
        Get
            crIntAcNo5 = mvarcrIntAcNo5
        End Get
        Set(ByVal Value As Double)
            mvarcrIntAcNo5 = Value
        End Set
    End Property

    Public Property Per1() As Double
        Get
            Per1 = mvarPer1
        End Get
        Set(ByVal Value As Double)
            mvarPer1 = Value
        End Set
    End Property

    Public Property Per2() As Double
        Get
            Per2 = mvarPer2
        End Get
        Set(ByVal Value As Double)
            mvarPer2 = Value
        End Set
    End Property

    Public Property Per3() As Double
        Get
            Per3 = mvarPer3
        End Get
        Set(ByVal Value As Double)
            mvarPer3 = Value
        End Set
    End Property

    Public Property Per4() As Double
        Get
            Per4 = mvarPer4
        End Get
        Set(ByVal Value As Double)
            mvarPer4 = Value
        End Set
    End Property

    Public Property Per5() As Double
        Get
            Per5 = mvarPer5
        End Get
        Set(ByVal Value As Double)
            mvarPer5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Only round-tripped through FillProperties and FillRs; no method in this class branches on
    ''' it.
    ''' </summary>
    Public Property IntFromLien() As Short
        Get
            IntFromLien = mvarIntFromLien
        End Get
        Set(ByVal Value As Short)
            mvarIntFromLien = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and changes nothing when the table is missing or
    ''' empty. Numbers default to 0 and strings to "" when a column is null, and dates keep
    ''' DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                ' IIf evaluates both arms, so each column is read even when it is null. That read
                ' is harmless, and with Option Strict Off the chosen value is converted to the
                ' property's type.
                Auto_Renamed = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                BranchCode = IIf(IsDBNull(.Item("BranchCode")), 0, .Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                DepositNumber = IIf(IsDBNull(.Item("DepositNumber")), 0, .Item("DepositNumber"))
                NotingDate = IIf(IsDBNull(.Item("Notingdate")), DBNull.Value, .Item("Notingdate"))
                EffectiveDate = IIf(IsDBNull(.Item("Effectivedate")), DBNull.Value, .Item("Effectivedate"))
                ReferanceNumber = IIf(IsDBNull(.Item("Referancenumber")), 0, .Item("Referancenumber"))
                ' DataRow column lookup ignores case when there is no exact match, so "amount" and
                ' "Amount" name the same column.
                Amount = IIf(IsDBNull(.Item("amount")), 0, .Item("Amount"))
                Remark = IIf(IsDBNull(.Item("remark")), "", .Item("Remark"))
                Indicator = IIf(IsDBNull(.Item("indicator")), 0, .Item("Indicator"))
                LienForAccount = IIf(IsDBNull(.Item("lienforaccount")), 0, .Item("Lienforaccount"))
                NotingOpr = IIf(IsDBNull(.Item("Notingopr")), 0, .Item("Notingopr"))
                NotingSpr = IIf(IsDBNull(.Item("Notingspr")), 0, .Item("Notingspr"))
                ' CancelDate is copied as it stands and may therefore hold DBNull.Value. FillRs
                ' turns an empty date back into DBNull through IsDateNull.
                CancelDate = .Item("Canceldate")
                CancelRemark = IIf(IsDBNull(.Item("Cancelremark")), "", .Item("Cancelremark"))
                CancelOpr = IIf(IsDBNull(.Item("Cancelopr")), 0, .Item("Cancelopr"))
                CancelSpr = IIf(IsDBNull(.Item("Cancelspr")), 0, .Item("Cancelspr"))
                CreatedOn = IIf(IsDBNull(.Item("CreatedOn")), DBNull.Value, .Item("CreatedOn"))
                ModifiedOn = IIf(IsDBNull(.Item("ModifiedOn")), DBNull.Value, .Item("ModifiedOn"))
                Flag = IIf(IsDBNull(.Item("Flag")), 0, .Item("Flag"))
                Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                ' The public correction fields are loaded here too, so GetRecord overwrites
                ' whatever the caller had set. Reject captures CorrectionSpr before calling
                ' GetRecord for this reason.
                CorrectionOpr = IIf(IsDBNull(.Item("Correctionopr")), 0, .Item("CorrectionOpr"))
                CorrectionSpr = IIf(IsDBNull(.Item("Correctionspr")), 0, .Item("CorrectionSpr"))
                NotingPattern = IIf(IsDBNull(.Item("NotingPattern")), "", .Item("NotingPattern"))
                NotingSubPattern = IIf(IsDBNull(.Item("NotingSubPattern")), "", .Item("NotingSubPattern"))
                NotingCharges = IIf(IsDBNull(.Item("NotingCharges")), 0, .Item("NotingCharges"))

                crIntAcNo1 = IIf(IsDBNull(.Item("crIntAcNo1")), 0, .Item("crIntAcNo1"))
                crIntAcNo2 = IIf(IsDBNull(.Item("crIntAcNo2")), 0, .Item("crIntAcNo2"))
                crIntAcNo3 = IIf(IsDBNull(.Item("crIntAcNo3")), 0, .Item("crIntAcNo3"))
                crIntAcNo4 = IIf(IsDBNull(.Item("crIntAcNo4")), 0, .Item("crIntAcNo4"))
                crIntAcNo5 = IIf(IsDBNull(.Item("crIntAcNo5")), 0, .Item("crIntAcNo5"))
                Per1 = IIf(IsDBNull(.Item("Per1")), 0, .Item("Per1"))
                Per2 = IIf(IsDBNull(.Item("Per2")), 0, .Item("Per2"))
                Per3 = IIf(IsDBNull(.Item("Per3")), 0, .Item("Per3"))
                Per4 = IIf(IsDBNull(.Item("Per4")), 0, .Item("Per4"))
                Per5 = IIf(IsDBNull(.Item("Per5")), 0, .Item("Per5"))

                IntFromLien = IIf(IsDBNull(.Item("IntFromLien")), 0, .Item("IntFromLien"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties: it writes the properties into row 0 of rsMain. Auto and
    ''' ReferanceNumber are never written. Optional fields that are zero or empty are stored as
    ''' DBNull, so reading them back gives 0 or "" again.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                .Item("BranchCode") = BranchCode
                .Item("Acno") = AcNo
                .Item("DepositNumber") = DepositNumber
                ' Dates that IsDateNull reports as empty are stored as NULL rather than as a
                ' default date.
                .Item("notingdate") = IIf(IsDateNull(NotingDate), DBNull.Value, NotingDate)
                .Item("effectivedate") = IIf(IsDateNull(EffectiveDate), DBNull.Value, EffectiveDate)
                .Item("amount") = Amount
                .Item("remark") = IIf(Remark = "", DBNull.Value, Remark)
                .Item("Indicator") = Indicator
                ' A zero reference account, operator or supervisor is saved as NULL, and
                ' FillProperties maps that NULL back to 0.
                .Item("Lienforaccount") = IIf(LienForAccount = 0, DBNull.Value, LienForAccount)
                .Item("Notingopr") = IIf(NotingOpr = 0, DBNull.Value, NotingOpr)
                .Item("Notingspr") = IIf(NotingSpr = 0, DBNull.Value, NotingSpr)
                .Item("Canceldate") = IIf(IsDateNull(CancelDate), DBNull.Value, CancelDate)
                .Item("Cancelremark") = IIf(CancelRemark = "", DBNull.Value, CancelRemark)
                .Item("Cancelopr") = IIf(CancelOpr = 0, DBNull.Value, CancelOpr)
                .Item("Cancelspr") = IIf(CancelSpr = 0, DBNull.Value, CancelSpr)
                ' These two use IsNothing rather than a date check, so a DBNull.Value loaded by
                ' FillProperties is written back unchanged.
                .Item("CreatedOn") = IIf(IsNothing(CreatedOn), DBNull.Value, CreatedOn)
                .Item("ModifiedOn") = IIf(IsNothing(ModifiedOn), DBNull.Value, ModifiedOn)
                .Item("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
                ' Authorised is always written as a number, including 0, because 0 is the value
                ' Pass sets and IsValidLien requires.
                .Item("Authorised") = Authorised
                .Item("CorrectionOpr") = IIf(CorrectionOpr = 0, DBNull.Value, CorrectionOpr)
                .Item("CorrectionSpr") = IIf(CorrectionSpr = 0, DBNull.Value, CorrectionSpr)
                .Item("NotingPattern") = IIf(mvarNotingPattern = "", DBNull.Value, mvarNotingPattern)
                .Item("NotingSubPattern") = IIf(mvarNotingSubPattern = "", DBNull.Value, mvarNotingSubPattern)
                .Item("NotingCharges") = NotingCharges

                ' The distribution pairs are written even when they are 0; FillProperties reads a
                ' null back as 0 in the same way.
                .Item("crIntAcNo1") = crIntAcNo1
                .Item("crIntAcNo2") = crIntAcNo2
                .Item("crIntAcNo3") = crIntAcNo3
                .Item("crIntAcNo4") = crIntAcNo4
                .Item("crIntAcNo5") = crIntAcNo5
                .Item("Per1") = Per1
                .Item("Per2") = Per2
                .Item("Per3") = Per3
                .Item("Per4") = Per4
                .Item("Per5") = Per5
                .Item("IntFromLien") = IntFromLien
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the lien with the given Auto. It returns False, its default, when no row exists;
    ''' otherwise it fills the properties, snapshots the amount and re-runs the account checks for
    ''' their side effects.
    ''' </summary>
    Public Function GetRecord(ByRef AutoNo As Integer) As Boolean
        Dim lvarData As dLien

        Try
            lvarData = New dLien
            ' rsMain is replaced even when the result is empty. InsertUpdateRecord depends on
            ' this, because the empty table keeps its columns for NewRow.
            rsMain = lvarData.GetRecord(AutoNo)
            If rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            mvarOldLienAmt = Amount
            GetRecord = True

            ' The result is ignored; the call runs for its side effects (names, currency,
            ' ValidLienAmount, ErrorStr). No deposit number is passed, so a deposit account stops
            ' at the deposit-number check. IsValid later repeats the check with DepositNumber.
            IsValidAccount(AcNo)
            ' The reference account is checked with pCanNot left at 1, so base type 1 is refused
            ' here.
            If LienForAccount > 0 Then
                IsValidRefAcno()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the first lien for an account and deposit number. Unlike GetRecord, it neither re-runs
    ''' the account checks nor snapshots the old amount; it fills only the two names.
    ''' </summary>
    Public Function GetRecordAcno(ByVal AccountID As Double, ByRef SerialNumber As Short, Optional ByVal blnPassQuery As Boolean = False) As Boolean
        Dim lvarData As dLien

        Try
            lvarData = New dLien
            If blnPassQuery = False Then
                rsMain = lvarData.GetRecordAcno(AccountID, SerialNumber)
            Else
                ' This query leaves out indicator 9 rows and orders by indicator. FillProperties
                ' then takes only the first row.
                rsMain = lvarData.GetRecordAcno(AccountID, SerialNumber, dbHelper.GetSelectQuery("lien") & " where acno=" & AccountID & " and depositnumber=" & SerialNumber & " and indicator <> 9 order by indicator")
            End If
            If rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            GetRecordAcno = True
            ' Names come from gAccountName, and only for account numbers greater than 0.
            FillAcNameProperties()

            lvarData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAcno", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the lien list from dLien for an account. An omitted SerialNumber becomes 0.
    ''' </summary>
    Public Function GetList(ByVal AcnoID As Double, Optional ByRef SerialNumber As Object = Nothing) As DataTable
        Dim sn As Short
        Dim rsTmp As DataTable
        Dim lvarData As dLien

        Try
            lvarData = New dLien
            ' With Option Strict Off, a non-null SerialNumber is converted to Short here.
            If IsNothing(SerialNumber) Then sn = 0 Else sn = SerialNumber
            rsTmp = lvarData.GetList(AcnoID, sn)
            lvarData = Nothing
            GetList = rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            rsTmp = Nothing
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the lien. On insert, or when no table is loaded, it reloads rsMain and adds a new row.
    ''' Cancellations and edits are logged before FillRs, because RecordChanges compares the row's
    ''' old values with the properties. After the save, the key and reference number are read back.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lvarData As dLien
        Dim Result As Boolean
        Dim dtWorkingDate As Object

        Try
            ' The working date is fetched once and used as the noting, effective and cancel date.
            dtWorkingDate = FetchWorkingDate(BranchCode)
            lvarData = New dLien
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                ' For a new lien no row is found, so rsMain is left as an empty table and the row
                ' added below becomes row 0, the row that FillRs fills.
                GetRecord(Auto_Renamed)
                ' An entry without a noting supervisor takes the working date and Authorised = 1.
                ' Reject deletes rows in that state outright. When NotingSpr is set, the caller's
                ' dates and Authorised value are kept.
                If NotingSpr = 0 Then
                    NotingDate = dtWorkingDate
                    EffectiveDate = dtWorkingDate
                    Authorised = 1
                End If
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            'Record Changes
            If Indicator = 9 And (blnPass = False And blnReject = False) Then
                ' A cancellation made outside Pass and Reject is stamped with the working date and
                ' logged as a change batch.
                CancelDate = dtWorkingDate
                RecordChanges()
            End If

            If UpdateMode = DataUpdateEnum.Update Then
                If blnPass = False And blnReject = False And blnIsCalledFromBGCancellation = False Then
                    ' An edit outside Pass and Reject sets Authorised to 2. Pass treats 2 as a
                    ' correction (CorrTem), and Reject restores the old values for such rows.
                    Authorised = 2
                    If AddEdit = AcAddEditEnum.Modify Then
                        ' A cancelled lien saved in Modify mode is logged twice, once by each
                        ' call, and each call takes its own batch number.
                        RecordChanges()
                    End If
                End If
            End If

            ' FillRs must run after RecordChanges, because it overwrites the old values that
            ' RecordChanges compares against.
            FillRs()
            Result = lvarData.InsertUpdateRecord(rsMain)

            If UpdateMode = DataUpdateEnum.Insert Then
                ' FillRs never writes these two columns; they are read from row 0 after the save.
                Auto_Renamed = rsMain.Rows(0).Item("Auto")
                ReferanceNumber = rsMain.Rows(0).Item("ReferanceNumber")
            End If

            InsertUpdateRecord = Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the lien account and refuses it on the first failed check: a missing account, base
    ''' type 1 or 5, the deposit rules for base type 6, not authorised, closed or dormant. Each
    ''' failure assigns ErrorStr and returns at once. On success it sets the name, currency, alpha
    ''' code, AcBalance and ValidLienAmount.
    ''' </summary>
    Public Function IsValidAccount(ByVal dblAcNo As Double, Optional ByRef lgLoginBr As Object = Nothing, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        Dim blnLoad As Boolean
        Dim clAcnt As bAccounts

        Try
            IsValidAccount = True
            ' The result fields are reset first, so a failed call leaves ValidLienAmount at 0 and
            ' the name empty.
            mvarValidLienAmount = 0
            mvarAcnoName = ""
            clAcnt = New bAccounts

            ' An omitted SerialNumber is Nothing, which compares equal to 0 under Option Strict
            ' Off, so it takes the account-only load.
            If SerialNumber = 0 Then
                blnLoad = clAcnt.GetRecord(dblAcNo)
            Else
                blnLoad = clAcnt.GetRecord(dblAcNo, SerialNumber)
            End If
            If blnLoad = False Then
                IsValidAccount = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0649") & "|"
                IsValidAccount = False
                Exit Function
            End If

            With clAcnt
                If blnLoad = True Then
                    LienAcAlpha = clAcnt.AccountType.AlphaCode
                    LienAcCurrency = clAcnt.CurrencyCode
                    mvarAcnoName = .Name '
                    ' A branch mismatch only sets WarningMessage; it does not fail the check.
                    If Not IsNothing(lgLoginBr) Then
                        If gBranchCode(dblAcNo) <> lgLoginBr Then
                            WarningMessage = GetBusinessMessage(BusinessResource.CommonResource, "Msg1003")
                        End If
                    End If

                    Select Case .BaseType
                        Case 1
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1004") & "|"
                            IsValidAccount = False
                            Exit Function
                        Case 5
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1005") & "|"
                            IsValidAccount = False
                            Exit Function
                        Case 6
                            ' Base type 6 needs a nonzero deposit number, a deposit master whose
                            ' status is not 9, and an account type whose LoanScheme is not 1.
                            If SerialNumber = 0 Then
                                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1006") & "|"
                                IsValidAccount = False
                                Exit Function
                            End If
                            If SerialNumber <> 0 Then
                                If Val(SerialNumber) = 0 Then
                                    ErrorStr = "Deposit number is blank,please specity deposit number" & "|"
                                    IsValidAccount = False
                                    Exit Function
                                End If
                                If .DepositMaster.Status = 9 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1007") & "|"
                                    IsValidAccount = False
                                    Exit Function
                                End If
                            End If
                            If .AccountType.LoanScheme = 1 Then
                                ErrorStr = "Lien Is Not Allowed in Selected Scheme |"
                                IsValidAccount = False
                                Exit Function
                            End If

                    End Select

                    ' Only an account whose Authorised is 0 is accepted.
                    If .Authorised <> 0 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1008") & "|"
                        IsValidAccount = False
                        Exit Function
                    End If

                    Select Case .Status
                        Case AccountStatusEnum.AccountClosed
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1009")
                            IsValidAccount = False
                            Exit Function
                        Case AccountStatusEnum.dormantAccounts
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1010")
                            IsValidAccount = False
                            Exit Function
                    End Select


                    ' Worked example for an ordinary account: a clear balance of 10000 plus a
                    ' drawing power of 5000 minus a freezing amount of 3000 gives 12000. For a
                    ' deposit, existing liens are subtracted: a deposit amount of 50000 less 20000
                    ' already under lien leaves 30000.
                    If IsValidAccount = True Then
                        If .BaseType <> 6 Then
                            mvarAcBalance = clAcnt.AccountMaster.ClearBalance
                            mvarValidLienAmount = clAcnt.AccountMaster.ClearBalance + clAcnt.AccountMaster.DrawingPower - clAcnt.AccountMaster.FreezingAmount
                        Else
                            ' The base is NetPayable when InterestIndicator is 1 and DepositAmount
                            ' otherwise.
                            If clAcnt.DepositMaster.InterestIndicator = 1 Then
                                mvarAcBalance = clAcnt.DepositMaster.NetPayable
                                mvarValidLienAmount = clAcnt.DepositMaster.NetPayable - GetTotalLienAmount(dblAcNo, SerialNumber)
                            Else
                                mvarAcBalance = clAcnt.DepositMaster.DepositAmount
                                mvarValidLienAmount = clAcnt.DepositMaster.DepositAmount - GetTotalLienAmount(dblAcNo, SerialNumber)
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            clAcnt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks dLien whether the account and deposit number are already linked to this reference
    ''' account. When the answer is True, a message is appended to ErrorStr, which is not reset
    ''' here.
    ''' </summary>
    Public Function CheckExistingRefAc(ByVal dAcno As Double, ByVal SerialNumber As Short, ByVal dLienForAcno As Double) As Boolean
        Dim lvarData As dLien

        Try
            lvarData = New dLien
            CheckExistingRefAc = lvarData.CheckExistingRefAc(dAcno, SerialNumber, dLienForAcno)
            If CheckExistingRefAc = True Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1011") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckExistingRefAc", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks before a save. It clears ErrorStr and appends every message, but an account
    ''' check that fails returns at once. pCanNot is passed to IsValidRefAcno; its default of 0
    ''' there lets a base type 1 reference account through.
    ''' </summary>
    Public Function IsValid(Optional ByVal pCanNot As Integer = 0) As Boolean
        Dim clDep As bDepositMaster

        Try
            IsValid = True
            ErrorStr = ""
            If BranchCode = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1012") & "|"
                IsValid = False
            End If

            If DepositNumber = 0 Then
                ' A DepositNumber of 0 checks a plain account, and any other value checks that
                ' deposit.
                If Not IsValidAccount(AcNo) Then IsValid = False : Exit Function
            Else
                If Not IsValidAccount(AcNo, , DepositNumber) Then IsValid = False : Exit Function
            End If

            If Amount = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1013") & "|"
                IsValid = False
            End If

            If AddEdit = AcAddEditEnum.Modify And (Indicator <> 9) Then
                ' Worked example: with an old amount of 5000, a new amount of 7000, charges of 100
                ' and a ValidLienAmount of 1500, the increase of 2100 exceeds 1500 and the edit is
                ' refused. The old amount is added back because the freezing amount that Pass
                ' raised already includes it.
                If Amount + NotingCharges - mvarOldLienAmt > ValidLienAmount Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1014") & "|"
                    IsValid = False
                End If
            Else
                ' New liens compare the full amount. In both branches a cancellation (indicator 9)
                ' skips the limit check.
                If Amount > ValidLienAmount And (Indicator <> 9) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1014") & "|"
                    IsValid = False
                End If
            End If

            If DepositNumber > 0 Then
                ' A lien on a deposit must name a reference account.
                If LienForAccount = 0 Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1015") & "|"
                End If
            End If

            If LienForAccount > 0 Then
                If IsValidRefAcno(pCanNot) = False Then
                    IsValid = False
                Else
                    ' When a new deposit lien is cancelled and the reference account's clear
                    ' balance is below 0, only a warning is added.
                    If Indicator = 9 And (AddEdit <> AcAddEditEnum.Modify) Then
                        If DepositNumber > 0 Then
                            If crLienRefAcBalance < 0 Then
                                WarningMessage = WarningMessage & GetBusinessMessage(BusinessResource.CommonResource, "Msg1016") & "|"
                            End If
                        End If
                    End If
                End If
            End If
            If NotingPattern <> "" And NotingSubPattern <> "" Then
                ' A literal 0 is passed for the ByRef PL account, so the account found by the
                ' charge lookup is discarded.
                CalcLienNotingChg = getLienNotingChg(0)
            End If

            ' The lien and reference accounts must share a currency. The message is formatted with
            ' the lien account's currency.
            If LienForAccount > 0 And LienAcCurrency <> RefAcCurrency Then
                IsValid = False
                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1017"), LienAcCurrency) & "|"
            End If

            ' This deposit-master check runs for every lien, including a DepositNumber of 0, and a
            ' ReceiptInCustody value of 1 refuses the lien.
            clDep = New bDepositMaster
            clDep.GetRecord(AcNo, DepositNumber)
            If clDep.ReceiptInCustody = 1 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1018") & "|"
            End If
            clDep = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks the LienForAccount reference account. When pCanNot is 1 (the default, as GetRecord
    ''' uses it), base type 1 is refused. Base type 6, an unauthorised account, closed or dormant
    ''' status (unless the lien is indicator 9) and self-reference are also refused. Every failure
    ''' assigns ErrorStr rather than appending to it.
    ''' </summary>
    Public Function IsValidRefAcno(Optional ByVal pCanNot As Integer = 1) As Boolean
        Dim blnLoad As Boolean
        Dim clAcnt As bAccounts

        Try
            IsValidRefAcno = True
            mvarLienForAcnoName = ""
            clAcnt = New bAccounts
            blnLoad = clAcnt.GetRecord(LienForAccount)
            If blnLoad = False Then
                IsValidRefAcno = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0649") & "|"
                Exit Function
            End If

            With clAcnt
                If blnLoad = True Then
                    RefAcAlpha = clAcnt.AccountType.AlphaCode
                    RefAcCurrency = clAcnt.CurrencyCode
                    mvarLienForAcnoName = .Name '
                    If .BaseType = 1 Then
                        If pCanNot = 1 Then
                            IsValidRefAcno = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1019") & "|"
                            Exit Function
                        End If
                    End If

                    Select Case .BaseType
                        Case 11 And (getBankNature <> 20) And ((ConfigurationManager.AppSettings("BankShortName") & "").ToUpper <> "VALVATIA")
                            IsValidRefAcno = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1021") & "|"
                        ' Base type 6, which IsValidAccount handles through the deposit master,
                        ' cannot be the reference account.
                        Case 6
                            IsValidRefAcno = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1022") & "|"
                            Exit Function
                    End Select


                    If .Authorised <> 0 Then
                        IsValidRefAcno = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1008") & "|"
                        Exit Function
                    Else
                        ' Status is ignored for cancellations, so a lien can be cancelled against
                        ' a closed or dormant reference account. These two cases do not exit, so
                        ' the self-reference check below still runs and can replace the message.
                        If Indicator <> 9 Then
                            Select Case .Status
                                Case AccountStatusEnum.AccountClosed
                                    IsValidRefAcno = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1009") & "|"
                                Case AccountStatusEnum.dormantAccounts
                                    IsValidRefAcno = False
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1010") & "|"
                            End Select
                        End If
                    End If

                    ' The reference account may not be the lien account itself.
                    If LienForAccount = AcNo Then
                        IsValidRefAcno = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1023") & "|"
                    End If

                    ' The balance is kept only when every check passed; IsValid reads it for its
                    ' cancellation warning.
                    If IsValidRefAcno = True Then
                        crLienRefAcBalance = clAcnt.AccountMaster.ClearBalance
                    End If
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidRefAcno", g_modName)
        Finally
            clAcnt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the account and deposit number to dLien and returns its list of deleted or reversed
    ''' liens.
    ''' </summary>
    Public Function GetDeleted_ReversalList(ByVal dAcno As Double, ByVal SerialNumber As Short) As DataTable
        Dim lvarData As dLien
        Dim rsTmp As DataTable

        Try
            lvarData = New dLien
            rsTmp = lvarData.GetDeleted_ReversalList(dAcno, SerialNumber)
            lvarData = Nothing
            GetDeleted_ReversalList = rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDeleted_ReversalList", g_modName)
        Finally
            lvarData = Nothing
            rsTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves a pending lien. ModifyAutho approves a new or edited lien and verificationAutho
    ''' approves a cancellation. Each branch reloads the row, clears Authorised, saves with blnPass
    ''' set, and then adjusts the account or deposit that holds the lien. Any failed save leaves
    ''' through Exit Try with a False result.
    ''' </summary>
    Public Function Pass(ByVal iBranchId As Integer, ByVal iAuto As Integer, ByRef AuthoId As AuthoIDEnum) As Boolean
        Dim ldbdWorkingDate As Date
        Dim clAcnt As bAccounts
        Dim clChangeHistory As dChangeHistory
        Dim lclsLimitAccount As bLimitAccount
        Dim clnewDep As bNewDate
        Dim llMaxAuto As Integer
        Dim llMaxAccount As Long
        Dim iOldCorrectionSpr As Integer
        Dim CorrTem As Boolean
        Dim fDOD As dFDODActivationTable

        Try
            Pass = False
            blnReject = False
            blnPass = False
            clChangeHistory = New dChangeHistory
            If AuthoId = AuthoIDEnum.ModifyAutho Then
                ' The approving supervisor left in NotingSpr is captured before GetRecord
                ' overwrites it from the stored row, and it is restored before the save.
                iOldCorrectionSpr = NotingSpr
                If GetRecord(iAuto) = True Then
                    blnPass = True
                    ' A value of 2 marks an edited lien (see InsertUpdateRecord). For such a row
                    ' the correction batch is closed and no charges are posted.
                    If Authorised = 2 Then
                        CorrTem = True
                    End If
                    Authorised = 0
                    NotingSpr = iOldCorrectionSpr
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        clAcnt = New bAccounts
                        'Update correct accno in freezing amount

                        If clAcnt.GetRecord(AcNo, DepositNumber) Then
                            If DepositNumber = 0 Then
                                ' For a plain account the lien raises the freezing amount: 3000
                                ' frozen plus a 2000 lien gives 5000. IsValidAccount subtracts
                                ' this amount when it computes ValidLienAmount.
                                clAcnt.AccountMaster.FreezingAmount = clAcnt.AccountMaster.FreezingAmount + Amount
                                If Not clAcnt.AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update) Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1024") & "|"
                                    Pass = False
                                    ' Exit Try skips the rest of the branch; Finally still runs
                                    ' and the function returns False.
                                    Exit Try
                                End If
                            Else
                                ' Deposits are marked with the lien flag instead of a frozen
                                ' amount.
                                clAcnt.DepositMaster.Lien = 1
                                If clAcnt.DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update) = False Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1025") & "|"
                                    Pass = False
                                    Exit Try
                                End If
                                If clAcnt.DepositMaster.InterestIndicator = 2 And crIntAcNo1 <> 0 Then
                                    ' Example: accounts 100 and 200 at 60 and 40, with the other
                                    ' three zero, give "100^60|200^40|0^0|0^0|0^0|". Zero pairs
                                    ' are included.
                                    clAcnt.DepositMaster.TDIntDistributionStr = crIntAcNo1 & COLUMNDELIMINATOR & Per1 & ROWDELIMINATOR & crIntAcNo2 & COLUMNDELIMINATOR & Per2 & ROWDELIMINATOR & crIntAcNo3 & COLUMNDELIMINATOR & Per3 & ROWDELIMINATOR & crIntAcNo4 & COLUMNDELIMINATOR & Per4 & ROWDELIMINATOR & crIntAcNo5 & COLUMNDELIMINATOR & Per5 & ROWDELIMINATOR
                                    If Not clAcnt.DepositMaster.DistributeIntMat(True) Then
                                        Pass = False
                                    End If
                                End If
                            End If
                        End If
                        clAcnt = Nothing

                        Pass = True
                        ' For a corrected row the result is that of the batch update. Otherwise
                        ' the result stays True, whatever the voucher returns.
                        If CorrTem = True Then
                            Pass = clChangeHistory.UpdateCorrectionBatch(CorrectionBatchNo, BranchCode, iOldCorrectionSpr, "")
                        Else
                            If NotingCharges > 0 Then
                                ' The lien amount is passed as the transaction amount on which the
                                ' charge is calculated, and NotingCharges as the voucher amount.
                                GenerateLienChargesVoucher(AcNo, 1, NotingCharges, 1, 0, NotingPattern, NotingSubPattern, Amount)

                            End If
                        End If
                    End If
                End If
            End If

            If AuthoId = AuthoIDEnum.verificationAutho Then
                ' The canceller's supervisor is captured before GetRecord reloads the row, as in
                ' the branch above.
                iOldCorrectionSpr = CancelSpr
                If GetRecord(iAuto) = True Then
                    blnPass = True
                    Authorised = 0
                    ' The cancellation is approved by setting Indicator 9 and Authorised 0 in one
                    ' save.
                    Indicator = 9
                    CancelSpr = iOldCorrectionSpr
                    If InsertUpdateRecord(DataUpdateEnum.Update) Then
                        clAcnt = New bAccounts
                        'Update correct accno in freezing amount'
                        If clAcnt.GetRecord(AcNo, DepositNumber) Then
                            If DepositNumber = 0 Then
                                ' Reverses the freeze that approval added: 5000 frozen less the
                                ' 2000 lien gives 3000.
                                clAcnt.AccountMaster.FreezingAmount = clAcnt.AccountMaster.FreezingAmount - Amount
                                If Not clAcnt.AccountMaster.InsertUpdateRecord(DataUpdateEnum.Update) Then
                                    Pass = False
                                    Exit Try
                                End If
                            Else
                                clAcnt.DepositMaster.Lien = 0
                                ' When an FDOD activation is present, it is cleared. The limit
                                ' account found through dFDODActivationTable is set to Authorised
                                ' 5 and passed with ClosingOdAutho, and the activation is marked
                                ' closed.
                                If clAcnt.DepositMaster.FDODActivated = True Then
                                    clAcnt.DepositMaster.FDODActivated = False
                                    fDOD = New dFDODActivationTable
                                    If fDOD.GetLimitAcNoAndLimitNo(clAcnt.DepositMaster.Acno, clAcnt.DepositMaster.DepositNumber, llMaxAccount, llMaxAuto) = True Then

                                        ' The limit account is touched only when both the account
                                        ' number and the auto number returned are positive.
                                        If llMaxAccount > 0 And llMaxAuto > 0 Then
                                            lclsLimitAccount = New bLimitAccount

                                            If lclsLimitAccount.GetRecord(llMaxAccount, llMaxAuto) = True Then
                                                lclsLimitAccount.Authorised = 5
                                                lclsLimitAccount.CorrOpr = iOldCorrectionSpr
                                                If lclsLimitAccount.InsertUpdateRecord(DataUpdateEnum.Update) = True Then
                                                    lclsLimitAccount.Pass(AuthoIDEnum.ClosingOdAutho, BranchCode, llMaxAccount, llMaxAuto, iOldCorrectionSpr, , , clAcnt.DepositMaster.MaturityDate)
                                                End If
                                            End If
                                            lclsLimitAccount = Nothing
                                        End If
                                    End If
                                    fDOD.MarkStatusAsClosed(clAcnt.DepositMaster.Acno, clAcnt.DepositMaster.DepositNumber) 'activediscativate
                                    fDOD = Nothing
                                    ldbdWorkingDate = FetchWorkingDate(iBranchId)
                                    ' Rates are reset through bNewDate only while the working date
                                    ' is before maturity.
                                    If ldbdWorkingDate >= clAcnt.DepositMaster.MaturityDate Then
                                    Else
                                        clnewDep = New bNewDate
                                        clnewDep.ReSetMultipleRate(ldbdWorkingDate, True, clAcnt.DepositMaster.Acno, clAcnt.DepositMaster.DepositNumber)
                                    End If
                                End If

                                ' The deposit master is saved once, after both the lien flag and
                                ' the FDOD flag have changed.
                                If clAcnt.DepositMaster.InsertUpdateRecord(DataUpdateEnum.Update) = False Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1025") & "|"
                                    Pass = False
                                    Exit Try
                                End If
                            End If
                        End If
                        clAcnt = Nothing

                        ' The cancellation's result is that of the correction batch update.
                        Pass = clChangeHistory.UpdateCorrectionBatch(CorrectionBatchNo, BranchCode, iOldCorrectionSpr, "")
                    End If
                End If
            End If
        Catch ex As Exception
            blnPass = False
            blnReject = False
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
            clAcnt = Nothing
            clnewDep = Nothing
            clChangeHistory = Nothing
            fDOD = Nothing
            lclsLimitAccount = Nothing
            ' Clearing the flags here means later InsertUpdateRecord calls go back to logging
            ' changes and marking rows pending.
            blnPass = False
            blnReject = False
        End Try
    End Function

    ''' <summary>
    ''' Undoes a pending entry. A new lien that was never approved (Authorised 1) is deleted. An
    ''' edited lien gets its old values back from the change batch, and a pending cancellation is
    ''' reverted to Indicator 0 with its cancel fields nulled. Rows are saved directly through
    ''' dLien, so RecordChanges never runs.
    ''' </summary>
    Public Function Reject(ByVal iBranchId As Integer, ByVal iAuto As Integer, ByRef AuthoId As AuthoIDEnum) As Boolean
        Dim clChangeHistory As dChangeHistory
        Dim iOldCorrectionSpr As Integer
        Dim lclsMisc As dLien

        Try
            Reject = False
            blnReject = False
            blnPass = False
            lclsMisc = New dLien
            If AuthoId = AuthoIDEnum.ModifyAutho Then
                ' Captured before GetRecord overwrites CorrectionSpr from the stored row.
                iOldCorrectionSpr = CorrectionSpr
                If GetRecord(iAuto) = True Then
                    If Authorised = 1 Then
                        ' Deleting the row and then saving the table removes the record.
                        rsMain.Rows(0).Delete()
                        If lclsMisc.InsertUpdateRecord(rsMain) = True Then
                            Reject = True
                        End If
                    Else
                        blnReject = True
                        rsMain.Rows(0).Item("Authorised") = 0
                        rsMain.Rows(0).Item("CorrectionSpr") = iOldCorrectionSpr
                        rsMain.Rows(0).Item("Indicator") = 0
                        clChangeHistory = New dChangeHistory
                        ' Old values are written into rsMain before the save. AndAlso skips the
                        ' batch update if the save fails, and both must succeed for a True result.
                        If UpdateOldValuesByRejection(CorrectionBatchNo, AcNo, Auto_Renamed, BranchCode) Then
                            If lclsMisc.InsertUpdateRecord(rsMain) = True AndAlso clChangeHistory.UpdateCorrectionBatch(CorrectionBatchNo, BranchCode, iOldCorrectionSpr) = True Then
                                Reject = True
                            End If
                        End If
                    End If
                End If
            End If

            ' A rejected cancellation returns the lien to Indicator 0 and Authorised 0 and empties
            ' every cancel column.
            If AuthoId = AuthoIDEnum.verificationAutho Then
                iOldCorrectionSpr = CancelSpr
                If GetRecord(iAuto) = True Then
                    blnReject = True
                    rsMain.Rows(0).Item("Authorised") = 0
                    rsMain.Rows(0).Item("Indicator") = 0
                    rsMain.Rows(0).Item("CancelOpr") = DBNull.Value
                    rsMain.Rows(0).Item("CancelDate") = DBNull.Value
                    rsMain.Rows(0).Item("CancelRemark") = DBNull.Value
                    rsMain.Rows(0).Item("CancelSpr") = DBNull.Value

                    If lclsMisc.InsertUpdateRecord(rsMain) = True Then
                        clChangeHistory = New dChangeHistory
                        If clChangeHistory.UpdateCorrectionBatch(CorrectionBatchNo, BranchCode, iOldCorrectionSpr) = True Then
                            Reject = True
                        End If
                    End If
                End If
            End If

            blnPass = False
            blnReject = False
        Catch ex As Exception
            blnPass = False
            blnReject = False
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
            clChangeHistory = Nothing
            lclsMisc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty table, so callers must test for Nothing.
    ''' </summary>
    Public Function GetAuthorisedList(ByVal dAcno As Double, ByVal SerialNumber As Short) As DataTable
        Dim lvarData As dLien
        Dim rsTmp As DataTable

        Try
            lvarData = New dLien
            rsTmp = lvarData.GetAuthorisedList(dAcno, SerialNumber)
            If rsTmp.Rows.Count > 0 Then GetAuthorisedList = rsTmp Else GetAuthorisedList = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthorisedList", g_modName)
        Finally
            rsTmp = Nothing
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A lighter form of the amount calculation in IsValidAccount that skips every status check. A
    ''' deposit always uses NetPayable, but AcBalance is set to DepositAmount. When the account does
    ''' not load, the result is 0.
    ''' </summary>
    Public Function GetValidLienAmount(ByVal dblAcNo As Double, Optional ByRef SerialNumber As Object = Nothing) As Decimal
        Dim blnLoad As Boolean
        Dim clAcnt As bAccounts

        Try
            clAcnt = New bAccounts
            If IsNothing(SerialNumber) Then
                blnLoad = clAcnt.GetRecord(dblAcNo)
            Else
                blnLoad = clAcnt.GetRecord(dblAcNo, SerialNumber)
            End If

            If blnLoad = True Then
                If clAcnt.BaseType <> 6 Then
                    mvarAcBalance = clAcnt.AccountMaster.ClearBalance
                    GetValidLienAmount = clAcnt.AccountMaster.ClearBalance + clAcnt.AccountMaster.DrawingPower - clAcnt.AccountMaster.FreezingAmount
                Else
                    mvarAcBalance = clAcnt.DepositMaster.DepositAmount
                    ' An omitted SerialNumber reaches GetTotalLienAmount as 0 through Option
                    ' Strict Off conversion.
                    GetValidLienAmount = clAcnt.DepositMaster.NetPayable - GetTotalLienAmount(dblAcNo, SerialNumber)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidLienAmount", g_modName)
        Finally
            clAcnt = Nothing
        End Try
    End Function

    Public Function GetTotalLienCancelledAmt(ByVal dblAcNo As Double, ByVal DepositNumber As Short) As Decimal
        Dim lvarData As dLien

        Try
            lvarData = New dLien
            GetTotalLienCancelledAmt = lvarData.GetTotalLienCancelledAmt(dblAcNo, DepositNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalLienCancelledAmt", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The existing lien total that IsValidAccount and GetValidLienAmount subtract from a deposit's
    ''' base amount.
    ''' </summary>
    Public Function GetTotalLienAmount(ByVal dblAcNo As Double, ByVal DepositNumber As Short) As Decimal
        Dim lvarData As dLien

        Try
            lvarData = New dLien
            GetTotalLienAmount = lvarData.GetTotalLienAmount(dblAcNo, DepositNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalLienAmount", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fails unless Authorised is 0. The message is appended without the "|" terminator.
    ''' </summary>
    Public Function IsValidLien() As Boolean
        Try
            IsValidLien = True

            If mvarAuthorised <> 0 Then
                ErrorStr = ErrorStr & "Lien is not authorised"
                IsValidLien = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidLien", g_modName)
        End Try
    End Function

    Public Function SaveAll() As Boolean
        Try
            SaveAll = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveAll", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one change-history batch under a fresh batch number. For a Modify that is not a
    ''' cancellation, it compares row 0 of rsMain (the old values) with Amount, LienForAccount and
    ''' Remark. For a cancellation it logs the cancel date and any remark. It must run before
    ''' FillRs.
    ''' </summary>
    Private Function RecordChanges() As Boolean
        Dim ldbdWorkingDate As Date
        Dim clChange As bChangeHistory
        Dim clRunNum As bRunningNumbers

        Try
            clChange = New bChangeHistory
            clRunNum = New bRunningNumbers
            ' Each call takes a new number; it is set back to 0 at the end.
            CorrectionBatchNo = clRunNum.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            clRunNum = Nothing
            ldbdWorkingDate = FetchWorkingDate(BranchCode)
            With rsMain
                If AddEdit = AcAddEditEnum.Modify And (Indicator <> 9) Then
                    ' Example: when the stored amount is 5000 and the property is 7000, one entry
                    ' is written with old 5000, new 7000 and the text "Old Amount:5000".
                    If (.Rows(0).Item("Amount") <> Amount) Then
                        clChange.AddChanges(BranchCode, CorrectionBatchNo, "Lien", "Amount", rsMain.Rows(0).Item("Amount"), "Old Amount:" & rsMain.Rows(0).Item("Amount"), Amount, "New Amount:" & Amount, AcNo, DepositNumber, ldbdWorkingDate, CorrectionOpr, 0, 0, NodeID, DBNull.Value, LienForAccount, Auto_Renamed)
                    End If
                    If (.Rows(0).Item("LienForAccount") <> LienForAccount) Then
                        clChange.AddChanges(BranchCode, CorrectionBatchNo, "Lien", "LienForAccount", rsMain.Rows(0).Item("LienForAccount"), "Old Ref A/c:" & rsMain.Rows(0).Item("LienForAccount"), LienForAccount, "New Ref A/c:" & LienForAccount, AcNo, DepositNumber, ldbdWorkingDate, CorrectionOpr, 0, 0, NodeID, DBNull.Value, LienForAccount, Auto_Renamed)
                    End If
                    ' A null stored remark compares as "", so a remark that stays empty is not
                    ' logged.
                    If IIf(IsDBNull(.Rows(0).Item("Remark")), "", .Rows(0).Item("Remark")) <> Remark Then
                        clChange.AddChanges(BranchCode, CorrectionBatchNo, "Lien", "Remark", rsMain.Rows(0).Item("Remark"), "Old Remarks:" & rsMain.Rows(0).Item("Remark"), Remark, "New Remarks:" & Remark, AcNo, DepositNumber, ldbdWorkingDate, CorrectionOpr, 0, 0, NodeID, DBNull.Value, LienForAccount, Auto_Renamed)
                    End If

                End If

                If Indicator = 9 Then
                    ' Cancel entries have an empty old value and carry CancelOpr as the operator.
                    clChange.AddChanges(BranchCode, CorrectionBatchNo, "Lien", "CancelDate", "", "", CancelDate, "Cancel Date:" & CancelDate, AcNo, DepositNumber, ldbdWorkingDate, CancelOpr, 0, 0, NodeID, DBNull.Value, LienForAccount, Auto_Renamed)
                    If CancelRemark <> "" Then
                        clChange.AddChanges(BranchCode, CorrectionBatchNo, "Lien", "CancelRemark", "", "", CancelRemark, "Cancel Remark:" & CancelRemark, AcNo, DepositNumber, ldbdWorkingDate, CancelOpr, 0, 0, NodeID, DBNull.Value, LienForAccount, Auto_Renamed)
                    End If
                End If

            End With
            CorrectionBatchNo = 0
            RecordChanges = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        Finally
            clChange = Nothing
            clRunNum = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies each OldValue from the change batch back into row 0 of rsMain. The column is chosen
    ''' by treating FieldCode as the column index, so a FieldCode of 7 overwrites column 7, and a
    ''' code with no matching index changes nothing. The function returns True even when nothing
    ''' matches.
    ''' </summary>
    Public Function UpdateOldValuesByRejection(ByVal lgBatchId As Integer, ByVal dblAcNo As Double, ByVal intDepNo As Short, ByVal lgBranchId As Integer) As Boolean
        Dim lvarData As dChangeHistory
        Dim lintCtr As Short
        Dim rsTmp As DataTable
        Dim rsDtl As DataRow

        Try
            lvarData = New dChangeHistory
            rsTmp = lvarData.GetListByBatchId(lgBatchId, lgBranchId, dblAcNo, Auto_Renamed)
            UpdateOldValuesByRejection = True
            If rsMain.Rows.Count > 0 AndAlso rsTmp.Rows.Count > 0 Then
                For Each rsDtl In rsTmp.Rows
                    For lintCtr = 0 To rsMain.Columns.Count - 1
                        ' With Option Strict Off, FieldCode is converted for the comparison with
                        ' the Short column index.
                        If lintCtr = rsDtl.Item("FieldCode") Then
                            rsMain.Rows(0).Item(lintCtr) = rsDtl.Item("OldValue")
                            Exit For
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateOldValuesByRejection", g_modName)
        Finally
            lvarData = Nothing
            rsTmp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up the change-history table code for "Lien" and lists the corrections for that branch
    ''' and auto number.
    ''' </summary>
    Public Function GetCorrectedListForAutho(ByVal pBranchId As Integer, ByVal pAutoNo As Integer) As DataTable
        Dim clChangeHistory As bChangeHistory
        Dim sModCode As Short

        Try
            clChangeHistory = New bChangeHistory
            sModCode = clChangeHistory.GetTableCode("Lien")
            GetCorrectedListForAutho = clChangeHistory.GetCorrectedListByTableCode(pBranchId, sModCode, , , pAutoNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectedListForAutho", g_modName)
        Finally
            clChangeHistory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the noting charge for AcNo under charge code 1011 and the current pattern pair. The
    ''' PL account found by the lookup is returned through poutPLAcno.
    ''' </summary>
    Private Function getLienNotingChg(ByRef poutPLAcno As Double) As Double
        Dim clChgCalc As bChargeCalc

        Try
            clChgCalc = New bChargeCalc
            getLienNotingChg = clChgCalc.GetRunTimeChgForPatternSubPattern(AcNo, 1011, NotingPattern, NotingSubPattern, poutPLAcno, , , BranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getLienNotingChg", g_modName)
        Finally
            clChgCalc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts NotingCharges as a credit to the charged account and a matching debit to the PL
    ''' account from GetPlAcNoForChg. When no PL account is found, it returns True without posting.
    ''' </summary>
    Private Function GenerateLienNotingChargesEntry() As Boolean
        Dim clsTrans As bDailyTransactions
        Dim lblnRet As Boolean
        Dim clChgCalc As bChargeCalc
        Dim AnsVal As Double

        Dim SelAcno As Double

        Try
            GenerateLienNotingChargesEntry = True
            clsTrans = New bDailyTransactions
            clChgCalc = New bChargeCalc
            SelAcno = AcNo
            ' A deposit lien charges its reference account instead of the deposit account.
            If DepositNumber > 0 Then
                SelAcno = LienForAccount
            End If

            AnsVal = clChgCalc.GetPlAcNoForChg(1011, SelAcno, BranchCode)
            If AnsVal > 0 Then
                With clsTrans
                    .AcNo = SelAcno
                    .BranchCode = BranchCode
                    .Amount = NotingCharges
                    .Particulars = "Lien Noting Charges"
                    .TrnType = 15
                    .CrDr = TransactionNatureEnum.Credit
                    .TrnProcessType = TransProcessEnum.BankProcess
                    .SystemGenerated = 1
                    .EntryNode = NodeID
                    .AuthorisationNode = NodeID
                    .OperatorID = NotingSpr
                    .Supervisor = NotingSpr
                    lblnRet = .InsertUpdateRecord(DataUpdateEnum.Insert)
                    ' Resetting TrnAuto makes the second insert a new row. The amount, branch,
                    ' nodes and operator carry over from the first entry.
                    .TrnAuto = 0
                    .AcNo = AnsVal
                    .CrDr = TransactionNatureEnum.Debit
                    .Particulars = "Lien Noting PL Charges"
                    .TrnProcessType = TransProcessEnum.BankProcess
                    .SystemGenerated = 1
                    lblnRet = .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With
                GenerateLienNotingChargesEntry = lblnRet
                Exit Function

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLienNotingChargesEntry", g_modName)
        Finally
            clsTrans = Nothing
            clChgCalc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes through to dLien, which returns the reference account and its name through the two
    ''' ByRef arguments.
    ''' </summary>
    Public Function GetLienRefAcno_Name(ByVal pAcno As Double, ByVal pDepNo As Short, ByRef pOutLienAc As Double, ByRef sOutAcName As String) As Object
        Dim lvarData As dLien
        Try
            lvarData = New dLien
            GetLienRefAcno_Name = lvarData.GetLienRefAcno_Name(pAcno, pDepNo, pOutLienAc, sOutAcName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienRefAcno_Name", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the list of reference links that dLien finds for the account and deposit number.
    ''' </summary>
    Public Function GetLienRefList(ByVal pAcno As Double, ByVal pDepNo As Short) As DataTable
        Dim lvarData As dLien
        Dim rsTmp As DataTable

        Try
            lvarData = New dLien
            rsTmp = lvarData.GetLienRefList(pAcno, pDepNo)
            GetLienRefList = rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienRefList", g_modName)
        Finally
            lvarData = Nothing
            rsTmp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing rather than an empty table when no lien names pAcno as its reference
    ''' account.
    ''' </summary>
    Public Function GetLienListFromRefAc(ByVal pAcno As Double) As DataTable
        Dim lvarData As dLien
        Dim rsTmp As DataTable

        Try
            lvarData = New dLien
            rsTmp = lvarData.GetLienListFromRefAc(pAcno)
            If rsTmp.Rows.Count > 0 Then GetLienListFromRefAc = rsTmp Else GetLienListFromRefAc = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienListFromRefAc", g_modName)
        Finally
            lvarData = Nothing
            rsTmp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fills the two names from gAccountName. An account number of 0 or less leaves the previous
    ''' name in place.
    ''' </summary>
    Private Function FillAcNameProperties() As Object
        Try
            If AcNo > 0 Then mvarAcnoName = gAccountName(AcNo)
            If LienForAccount > 0 Then mvarLienForAcnoName = gAccountName(LienForAccount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillAcNameProperties", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as InsertUpdateRecord, except that a new row always takes the working dates and
    ''' Authorised 0, and an update outside Pass and Reject also sets Authorised 0 instead of 2.
    ''' blnIsCalledFromBGCancellation is not consulted.
    ''' </summary>
    Public Function InsertUpdateRecordForCancellation(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lvarData As dLien
        Dim Result As Boolean
        Dim dtWorkingDate As Object

        Try
            dtWorkingDate = FetchWorkingDate(BranchCode)
            lvarData = New dLien
            If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(Auto_Renamed)
                NotingDate = dtWorkingDate
                EffectiveDate = dtWorkingDate
                Authorised = 0
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            'Record Changes
            If Indicator = 9 And (blnPass = False And blnReject = False) Then
                CancelDate = dtWorkingDate
                RecordChanges()
            End If

            If UpdateMode = DataUpdateEnum.Update Then
                If blnPass = False And blnReject = False Then
                    Authorised = 0
                    If AddEdit = AcAddEditEnum.Modify Then
                        RecordChanges()
                    End If
                End If
            End If

            FillRs()
            Result = lvarData.InsertUpdateRecord(rsMain)

            If UpdateMode = DataUpdateEnum.Insert Then
                Auto_Renamed = rsMain.Rows(0).Item("Auto")
                ReferanceNumber = rsMain.Rows(0).Item("ReferanceNumber")
            End If

            InsertUpdateRecordForCancellation = Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecordForCancellation", g_modName)
        Finally
            lvarData = Nothing
        End Try
    End Function
    '====================================================================
    Public Function GenerateLienChargesVoucher(ByVal dblAcno As Double, _
                                               ByVal iVchTp As Short, _
                                               ByVal crVchAmt As Decimal, _
                                               ByVal iCmExch As Short, _
                                               ByVal pAgstAutoNo As Integer, _
                                               ByVal pPatNo As String, _
                                               ByVal pSubPatNo As String, _
                                               ByVal crTrnAmt As Decimal _
                                               ) As Boolean
        ' Posts a charges voucher in two legs on one reused udTrans: first for dblAcno, then for
        ' the PL account returned by GetRunTimeChgForPatternSubPattern. Both legs carry crVchAmt,
        ' and the calculated charge goes into ActualCharge. The function returns False when no PL
        ' account is found or when the second insert fails.
        Dim PLAcno As Double  'Auto Variable
        Dim VchAmt As Decimal 'Auto Variable
        ' Never assigned in this method, so 0 is passed to AddRecToIncomeLekage.
        Dim iRecvStop As Integer ''For ICS

        Dim clsRemit As New bRemitParameters
        Dim clChgCal As New bChargeCalc
        Dim udTrans As New uDailyTransactions

        Try
            GenerateLienChargesVoucher = True

            ' 1. Initialise the variables to be used
            clChgCal = New bChargeCalc

            ' 3. Calculate charges
            VchAmt = clChgCal.GetRunTimeChgForPatternSubPattern(dblAcno, 1011, pPatNo, pSubPatNo, PLAcno, crTrnAmt, crTrnAmt, udTrans.BranchCode)

            ' 4. Validate the account to be debited for charges
            If PLAcno = 0 Then
                ' The charge lookup sets PLAcno through its ByRef argument; 0 means no PL account
                ' was found, and the message is appended.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0264") & "|"
                GenerateLienChargesVoucher = False
                Exit Function
            End If

            ' 5. Generate entries for the calculated charges vouchers
            With udTrans
                ' 5.1. Debit the customers account number being calculated charges for
                .BranchCode = BranchCode
                ' Fields set for the first leg stay on udTrans unless the second leg overwrites
                ' them.
                .CrDr = 6
                .TrnType = 3
                .AcNo = dblAcno
                .Amount = crVchAmt
                .Particulars = "Lien noting charges"
                .VoucherType = VoucherTypesEnum.Charges
                .VoucherTakenFrom = 1 'Single Account entry
                .TrnProcessType = TransProcessEnum.BankProcess
                .Status = 0
                .DenominationFlag = 1
                .SystemGenerated = 1
                .InsertUpdateRecord(DataUpdateEnum.Insert)

                ' 5.3. Credit the PL account number with charges
                .TrnType = 15
                .AcNo = PLAcno
                .CrDr = 3
                .Amount = crVchAmt
                ' The posted Amount is the caller's crVchAmt, while ActualCharge keeps the
                ' calculated VchAmt; both reach AddRecToIncomeLekage.
                .ActualCharge = VchAmt
                .Particulars = "Lien noting charges"
                .VoucherType = VoucherTypesEnum.Charges
                .VoucherTakenFrom = 1 'Single Account entry
                .TrnProcessType = TransProcessEnum.BankProcess
                .Status = 0
                .DenominationFlag = 1
                .SystemGenerated = 1
                .ActualCharge = VchAmt

                If .InsertUpdateRecord(DataUpdateEnum.Insert) = False Then
                    GenerateLienChargesVoucher = False
                    Exit Function
                End If

                ' Called with the second leg's values, that is the PL entry's auto number, CrDr
                ' and amounts.
                AddRecToIncomeLekage(iCmExch, .BranchCode, .TrnDate, .Auto_Renamed, dblAcno, PLAcno, .CrDr, .Particulars, iRecvStop, pPatNo, pSubPatNo, .ActualCharge, .Amount, crTrnAmt, 0)

            End With
            'Voucher Generated
            clChgCal = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLienChargesVoucher", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes through to dLien, which finds a deposit account from the reference account and
    ''' scheme.
    ''' </summary>
    Public Function GetDepositAcnoFromRefAcno(ByVal pAcno As Double, ByVal pScheme As Integer) As Double
        Dim lvarData As New dLien
        Try
            GetDepositAcnoFromRefAcno = lvarData.GetDepositAcnoFromRefAcno(pAcno, pScheme)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositAcnoFromRefAcno", g_modName)
        Finally
            lvarData = Nothing

        End Try
    End Function
End Class
