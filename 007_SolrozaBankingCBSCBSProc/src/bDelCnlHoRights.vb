' Loads a record from dDelCnlHoRight into rsMain, exposes each of its columns as a Short or
' Decimal property, and writes the properties back through the same data class. GetRecord fetches
' the table and, when it has at least one row, copies row 0 into the backing fields through
' FillProperties. InsertUpdateRecord can first insert a fresh row at index 0, then copies every
' property into row 0 through FillRs and hands the whole table to
' dDelCnlHoRight.InsertUpdateRecord. rsMain is the state these methods share, so an update needs a
' prior GetRecord that returned rows. Exceptions raised inside each routine's Try block are
' rethrown through LANVOVEXError with the routine's name and g_modName.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bDelCnlHoRights
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError with the method name so a wrapped exception shows where it came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDelCnlHoRights"

#Region " Class Level Variable Declarations "

    ''' <summary>
    ''' Backing fields for the properties of the same name. Each one is read from, and written back
    ''' to, the matching column of row 0 of rsMain; nothing else in the class reads or changes them.
    ''' </summary>
    Private mvarTouchScreen As Short

    Private mvarCallCentre As Short

    Private mvareBanking As Short

    Private mvarRAT As Short

    Private mvarTeleBanking As Short

    Private mvarMobileBanking As Short

    Private mvarPOS As Short

    Private mvarATM As Short

    Private mvarTrn2GroupAcs As Short

    ''' <summary>
    ''' Every Limit field is Decimal and keeps fractional amounts. All other fields are Short and
    ''' hold whole numbers from -32768 to 32767.
    ''' </summary>
    Private mvarTrn2GroupLimit As Decimal

    Private mvarTrn2GroupLevel As Short

    Private mvarTrn2OtherAcs As Short

    Private mvarTrn2OtherLimit As Decimal

    Private mvarTrn2OtherLevel As Short

    Private mvarTrn2UtililtyAcs As Short

    Private mvarTrn2UtililtyLimit As Decimal

    Private mvarTrn2UtililtyLevel As Short

    Private mvarTrn2GovtAcs As Short

    Private mvarTrn2GovtLimit As Decimal

    Private mvarTrn2GovtLevel As Short

    Private mvarTrn2RDAcs As Short

    Private mvarTrn2RDLimit As Decimal

    Private mvarTrn2RDLevel As Short

    Private mvarTrn2FDAcs As Short

    Private mvarTrn2FDLimit As Decimal

    Private mvarTrn2FDLevel As Short

    ''' <summary>
    ''' From here on, each group (TD, DD, locker, stop payment, cheque, statement, file) has a value
    ''' and a Level field, and only DDIssue also has a Limit. The Trn2 groups above each carry an
    ''' Acs, Limit and Level trio.
    ''' </summary>
    Private mvarTDIntTransfer As Short

    Private mvarTDIntTransferLevel As Short

    Private mvarTDRenew As Short

    Private mvarTDRenewLevel As Short

    Private mvarDDIssue As Short

    Private mvarDDIssueLimit As Decimal

    Private mvarDDIssueLevel As Short

    Private mvarLockerRent As Short

    Private mvarLockerRentLevel As Short

    Private mvarStopPayment As Short

    Private mvarStopPaymentLevel As Short

    Private mvarChqIssue As Short

    Private mvarChqIssueLevel As Short

    Private mvarPartyStmt As Short

    Private mvarPartyStmtLevel As Short

    Private mvarFileDownLoad As Short

    Private mvarFileDownLoadLevel As Short

    Private mvarFileUpload As Short

    Private mvarFileUploadLevel As Short

    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. It starts as an empty
    ''' table with no columns, so FillRs cannot find any column until GetRecord has replaced it with
    ''' the table from the data layer.
    ''' </summary>
    Private rsMain As New DataTable

#End Region

#Region " Public Propert Declarations "

    ''' <summary>
    ''' Each property below only reads or writes its backing field, with no check on range or sign.
    ''' A value set by a caller reaches the data layer only when InsertUpdateRecord runs FillRs, and
    ''' a later GetRecord that finds a row overwrites it.
    ''' </summary>
    Public Property TouchScreen() As Short
        Get

            TouchScreen = mvarTouchScreen

        End Get

        Set(ByVal Value As Short)

            mvarTouchScreen = Value

        End Set

    End Property

    Public Property CallCentre() As Short
        Get

            CallCentre = mvarCallCentre

        End Get

        Set(ByVal Value As Short)

            mvarCallCentre = Value

        End Set

    End Property

    Public Property eBanking() As Short
        Get

            eBanking = mvareBanking

        End Get

        Set(ByVal Value As Short)

            mvareBanking = Value

        End Set

    End Property

    ''' <summary>
    ''' Backed by mvarRAT and paired with the column RAT in both FillProperties and FillRs.
    ''' </summary>
    Public Property Rat() As Short
        Get

            Rat = mvarRAT

        End Get

        Set(ByVal Value As Short)

            mvarRAT = Value

        End Set

    End Property

    Public Property TeleBanking() As Short
        Get

            TeleBanking = mvarTeleBanking

        End Get

        Set(ByVal Value As Short)

            mvarTeleBanking = Value

        End Set

    End Property

    Public Property MobileBanking() As Short
        Get

            MobileBanking = mvarMobileBanking

        End Get

        Set(ByVal Value As Short)

            mvarMobileBanking = Value

        End Set

    End Property

    Public Property POS() As Short
        Get

            POS = mvarPOS

        End Get

        Set(ByVal Value As Short)

            mvarPOS = Value

        End Set

    End Property

    Public Property ATM() As Short
        Get

            ATM = mvarATM

        End Get

        Set(ByVal Value As Short)

            mvarATM = Value

        End Set

    End Property

    Public Property Trn2GroupAcs() As Short
        Get

            Trn2GroupAcs = mvarTrn2GroupAcs

        End Get

        Set(ByVal Value As Short)

            mvarTrn2GroupAcs = Value

        End Set

    End Property

    ''' <summary>
    ''' Decimal like every Limit property, so 1500.75 keeps its fraction here while the Acs and
    ''' Level values beside it are Short.
    ''' </summary>
    Public Property Trn2GroupLimit() As Decimal
        Get

            Trn2GroupLimit = mvarTrn2GroupLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarTrn2GroupLimit = Value

        End Set

    End Property

    Public Property Trn2GroupLevel() As Short
        Get

            Trn2GroupLevel = mvarTrn2GroupLevel

        End Get

        Set(ByVal Value As Short)

            mvarTrn2GroupLevel = Value

        End Set

    End Property

    Public Property Trn2OtherAcs() As Short
        Get

            Trn2OtherAcs = mvarTrn2OtherAcs

        End Get

        Set(ByVal Value As Short)

            mvarTrn2OtherAcs = Value

        End Set

    End Property

    Public Property Trn2OtherLimit() As Decimal
        Get

            Trn2OtherLimit = mvarTrn2OtherLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarTrn2OtherLimit = Value

        End Set

    End Property

    Public Property Trn2OtherLevel() As Short
        Get

            Trn2OtherLevel = mvarTrn2OtherLevel

        End Get

        Set(ByVal Value As Short)

            mvarTrn2OtherLevel = Value

        End Set

    End Property

    Public Property Trn2UtililtyAcs() As Short
        Get

            Trn2UtililtyAcs = mvarTrn2UtililtyAcs

        End Get

        Set(ByVal Value As Short)

            mvarTrn2UtililtyAcs = Value

        End Set

    End Property

    Public Property Trn2UtililtyLimit() As Decimal
        Get

            Trn2UtililtyLimit = mvarTrn2UtililtyLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarTrn2UtililtyLimit = Value

        End Set

    End Property

    Public Property Trn2UtililtyLevel() As Short
        Get

            Trn2UtililtyLevel = mvarTrn2UtililtyLevel

        End Get

        Set(ByVal Value As Short)

            mvarTrn2UtililtyLevel = Value

        End Set

    End Property

    Public Property Trn2GovtAcs() As Short
        Get

            Trn2GovtAcs = mvarTrn2GovtAcs

        End Get

        Set(ByVal Value As Short)

            mvarTrn2GovtAcs = Value

        End Set

    End Property

    Public Property Trn2GovtLimit() As Decimal
        Get

            Trn2GovtLimit = mvarTrn2GovtLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarTrn2GovtLimit = Value

        End Set

    End Property

    Public Property Trn2GovtLevel() As Short
        Get

            Trn2GovtLevel = mvarTrn2GovtLevel

        End Get

        Set(ByVal Value As Short)

            mvarTrn2GovtLevel = Value

        End Set

    End Property

    Public Property Trn2RDAcs() As Short
        Get

            Trn2RDAcs = mvarTrn2RDAcs

        End Get

        Set(ByVal Value As Short)

            mvarTrn2RDAcs = Value

        End Set

    End Property

    Public Property Trn2RDLimit() As Decimal
        Get

            Trn2RDLimit = mvarTrn2RDLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarTrn2RDLimit = Value

        End Set

    End Property

    Public Property Trn2RDLevel() As Short
        Get

            Trn2RDLevel = mvarTrn2RDLevel

        End Get

        Set(ByVal Value As Short)

            mvarTrn2RDLevel = Value

        End Set

    End Property

    Public Property Trn2FDAcs() As Short
        Get

            Trn2FDAcs = mvarTrn2FDAcs

        End Get

        Set(ByVal Value As Short)

            mvarTrn2FDAcs = Value

        End Set

    End Property

    Public Property Trn2FDLimit() As Decimal
        Get

            Trn2FDLimit = mvarTrn2FDLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarTrn2FDLimit = Value

        End Set

    End Property

    Public Property Trn2FDLevel() As Short
        Get

            Trn2FDLevel = mvarTrn2FDLevel

        End Get

        Set(ByVal Value As Short)

            mvarTrn2FDLevel = Value

        End Set

    End Property

    ''' <summary>
    ''' Read and written through the TDIntTransfer column by the same null-to-zero rule as the other
    ''' properties.
    ''' </summary>
    Public Property TDIntTransfer() As Short
        Get

            TDIntTransfer = mvarTDIntTransfer

        End Get

        Set(ByVal Value As Short)

            mvarTDIntTransfer = Value

        End Set

    End Property

    Public Property TDIntTransferLevel() As Short
        Get

            TDIntTransferLevel = mvarTDIntTransferLevel

        End Get

        Set(ByVal Value As Short)

            mvarTDIntTransferLevel = Value

        End Set

    End Property

    Public Property TDRenew() As Short
        Get

            TDRenew = mvarTDRenew

        End Get

        Set(ByVal Value As Short)

            mvarTDRenew = Value

        End Set

    End Property

    Public Property TDRenewLevel() As Short
        Get

            TDRenewLevel = mvarTDRenewLevel

        End Get

        Set(ByVal Value As Short)

            mvarTDRenewLevel = Value

        End Set

    End Property

    Public Property DDIssue() As Short
        Get

            DDIssue = mvarDDIssue

        End Get

        Set(ByVal Value As Short)

            mvarDDIssue = Value

        End Set

    End Property

    ''' <summary>
    ''' The only Limit property outside the Trn2 groups; FillProperties converts its column to
    ''' Decimal.
    ''' </summary>
    Public Property DDIssueLimit() As Decimal
        Get

            DDIssueLimit = mvarDDIssueLimit

        End Get

        Set(ByVal Value As Decimal)

            mvarDDIssueLimit = Value

        End Set

    End Property

    Public Property DDIssueLevel() As Short
        Get

            DDIssueLevel = mvarDDIssueLevel

        End Get

        Set(ByVal Value As Short)

            mvarDDIssueLevel = Value

        End Set

    End Property

    Public Property LockerRent() As Short
        Get

            LockerRent = mvarLockerRent

        End Get

        Set(ByVal Value As Short)

            mvarLockerRent = Value

        End Set

    End Property

    Public Property LockerRentLevel() As Short
        Get

            LockerRentLevel = mvarLockerRentLevel

        End Get

        Set(ByVal Value As Short)

            mvarLockerRentLevel = Value

        End Set

    End Property

    Public Property StopPayment() As Short
        Get

            StopPayment = mvarStopPayment

        End Get

        Set(ByVal Value As Short)

            mvarStopPayment = Value

        End Set

    End Property

    Public Property StopPaymentLevel() As Short
        Get

            StopPaymentLevel = mvarStopPaymentLevel

        End Get

        Set(ByVal Value As Short)

            mvarStopPaymentLevel = Value

        End Set

    End Property

    Public Property ChqIssue() As Short
        Get

            ChqIssue = mvarChqIssue

        End Get

        Set(ByVal Value As Short)

            mvarChqIssue = Value

        End Set

    End Property

    Public Property ChqIssueLevel() As Short
        Get

            ChqIssueLevel = mvarChqIssueLevel

        End Get

        Set(ByVal Value As Short)

            mvarChqIssueLevel = Value

        End Set

    End Property

    Public Property PartyStmt() As Short
        Get

            PartyStmt = mvarPartyStmt

        End Get

        Set(ByVal Value As Short)

            mvarPartyStmt = Value

        End Set

    End Property

    Public Property PartyStmtLevel() As Short
        Get

            PartyStmtLevel = mvarPartyStmtLevel

        End Get

        Set(ByVal Value As Short)

            mvarPartyStmtLevel = Value

        End Set

    End Property

    Public Property FileDownLoad() As Short
        Get

            FileDownLoad = mvarFileDownLoad

        End Get

        Set(ByVal Value As Short)

            mvarFileDownLoad = Value

        End Set

    End Property

    Public Property FileDownLoadLevel() As Short
        Get

            FileDownLoadLevel = mvarFileDownLoadLevel

        End Get

        Set(ByVal Value As Short)

            mvarFileDownLoadLevel = Value

        End Set

    End Property

    Public Property FileUpload() As Short
        Get

            FileUpload = mvarFileUpload

        End Get

        Set(ByVal Value As Short)

            mvarFileUpload = Value

        End Set

    End Property

    Public Property FileUploadLevel() As Short
        Get

            FileUploadLevel = mvarFileUploadLevel

        End Get

        Set(ByVal Value As Short)

            mvarFileUploadLevel = Value

        End Set

    End Property

#End Region

#Region " Private Functions/Subroutines "

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into 0. GetRecord calls it
    ''' only after finding at least one row, and any rows after the first are never read.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain

                ' IIf evaluates both arms, so the column is read twice even when it is NULL. A
                ' missing column throws before the null test applies. The Object result converts
                ' to Short at run time; a stored value outside -32768..32767 throws
                ' OverflowException, which reaches the caller through LANVOVEXError.
                TouchScreen = IIf(IsDBNull(.Rows(0).Item("TouchScreen")), 0, .Rows(0).Item("TouchScreen"))
                CallCentre = IIf(IsDBNull(.Rows(0).Item("CallCentre")), 0, .Rows(0).Item("CallCentre"))
                eBanking = IIf(IsDBNull(.Rows(0).Item("eBanking")), 0, .Rows(0).Item("eBanking"))
                ' The RAT column feeds the Rat property.
                Rat = IIf(IsDBNull(.Rows(0).Item("RAT")), 0, .Rows(0).Item("RAT"))
                TeleBanking = IIf(IsDBNull(.Rows(0).Item("TeleBanking")), 0, .Rows(0).Item("TeleBanking"))
                MobileBanking = IIf(IsDBNull(.Rows(0).Item("MobileBanking")), 0, .Rows(0).Item("MobileBanking"))
                POS = IIf(IsDBNull(.Rows(0).Item("POS")), 0, .Rows(0).Item("POS"))
                ATM = IIf(IsDBNull(.Rows(0).Item("ATM")), 0, .Rows(0).Item("ATM"))
                Trn2GroupAcs = IIf(IsDBNull(.Rows(0).Item("Trn2GroupAcs")), 0, .Rows(0).Item("Trn2GroupAcs"))
                ' Limit columns convert to Decimal, so a stored 25000.50 becomes 25000.50 and a
                ' NULL becomes 0. Because FillRs later writes 0 back, a load followed by an update
                ' turns that NULL into 0 in the row.
                Trn2GroupLimit = IIf(IsDBNull(.Rows(0).Item("Trn2GroupLimit")), 0, .Rows(0).Item("Trn2GroupLimit"))
                Trn2GroupLevel = IIf(IsDBNull(.Rows(0).Item("Trn2GroupLevel")), 0, .Rows(0).Item("Trn2GroupLevel"))
                Trn2OtherAcs = IIf(IsDBNull(.Rows(0).Item("Trn2OtherAcs")), 0, .Rows(0).Item("Trn2OtherAcs"))
                Trn2OtherLimit = IIf(IsDBNull(.Rows(0).Item("Trn2OtherLimit")), 0, .Rows(0).Item("Trn2OtherLimit"))
                Trn2OtherLevel = IIf(IsDBNull(.Rows(0).Item("Trn2OtherLevel")), 0, .Rows(0).Item("Trn2OtherLevel"))
                Trn2UtililtyAcs = IIf(IsDBNull(.Rows(0).Item("Trn2UtililtyAcs")), 0, .Rows(0).Item("Trn2UtililtyAcs"))
                Trn2UtililtyLimit = IIf(IsDBNull(.Rows(0).Item("Trn2UtililtyLimit")), 0, .Rows(0).Item("Trn2UtililtyLimit"))
                Trn2UtililtyLevel = IIf(IsDBNull(.Rows(0).Item("Trn2UtililtyLevel")), 0, .Rows(0).Item("Trn2UtililtyLevel"))
                Trn2GovtAcs = IIf(IsDBNull(.Rows(0).Item("Trn2GovtAcs")), 0, .Rows(0).Item("Trn2GovtAcs"))
                Trn2GovtLimit = IIf(IsDBNull(.Rows(0).Item("Trn2GovtLimit")), 0, .Rows(0).Item("Trn2GovtLimit"))
                Trn2GovtLevel = IIf(IsDBNull(.Rows(0).Item("Trn2GovtLevel")), 0, .Rows(0).Item("Trn2GovtLevel"))
                Trn2RDAcs = IIf(IsDBNull(.Rows(0).Item("Trn2RDAcs")), 0, .Rows(0).Item("Trn2RDAcs"))
                Trn2RDLimit = IIf(IsDBNull(.Rows(0).Item("Trn2RDLimit")), 0, .Rows(0).Item("Trn2RDLimit"))
                Trn2RDLevel = IIf(IsDBNull(.Rows(0).Item("Trn2RDLevel")), 0, .Rows(0).Item("Trn2RDLevel"))
                Trn2FDAcs = IIf(IsDBNull(.Rows(0).Item("Trn2FDAcs")), 0, .Rows(0).Item("Trn2FDAcs"))
                Trn2FDLimit = IIf(IsDBNull(.Rows(0).Item("Trn2FDLimit")), 0, .Rows(0).Item("Trn2FDLimit"))
                Trn2FDLevel = IIf(IsDBNull(.Rows(0).Item("Trn2FDLevel")), 0, .Rows(0).Item("Trn2FDLevel"))
                TDIntTransfer = IIf(IsDBNull(.Rows(0).Item("TDIntTransfer")), 0, .Rows(0).Item("TDIntTransfer"))
                TDIntTransferLevel = IIf(IsDBNull(.Rows(0).Item("TDIntTransferLevel")), 0, .Rows(0).Item("TDIntTransferLevel"))
                TDRenew = IIf(IsDBNull(.Rows(0).Item("TDRenew")), 0, .Rows(0).Item("TDRenew"))
                TDRenewLevel = IIf(IsDBNull(.Rows(0).Item("TDRenewLevel")), 0, .Rows(0).Item("TDRenewLevel"))
                DDIssue = IIf(IsDBNull(.Rows(0).Item("DDIssue")), 0, .Rows(0).Item("DDIssue"))
                DDIssueLimit = IIf(IsDBNull(.Rows(0).Item("DDIssueLimit")), 0, .Rows(0).Item("DDIssueLimit"))
                DDIssueLevel = IIf(IsDBNull(.Rows(0).Item("DDIssueLevel")), 0, .Rows(0).Item("DDIssueLevel"))
                LockerRent = IIf(IsDBNull(.Rows(0).Item("LockerRent")), 0, .Rows(0).Item("LockerRent"))
                LockerRentLevel = IIf(IsDBNull(.Rows(0).Item("LockerRentLevel")), 0, .Rows(0).Item("LockerRentLevel"))
                StopPayment = IIf(IsDBNull(.Rows(0).Item("StopPayment")), 0, .Rows(0).Item("StopPayment"))
                StopPaymentLevel = IIf(IsDBNull(.Rows(0).Item("StopPaymentLevel")), 0, .Rows(0).Item("StopPaymentLevel"))
                ChqIssue = IIf(IsDBNull(.Rows(0).Item("ChqIssue")), 0, .Rows(0).Item("ChqIssue"))
                ChqIssueLevel = IIf(IsDBNull(.Rows(0).Item("ChqIssueLevel")), 0, .Rows(0).Item("ChqIssueLevel"))
                PartyStmt = IIf(IsDBNull(.Rows(0).Item("PartyStmt")), 0, .Rows(0).Item("PartyStmt"))
                PartyStmtLevel = IIf(IsDBNull(.Rows(0).Item("PartyStmtLevel")), 0, .Rows(0).Item("PartyStmtLevel"))
                FileDownLoad = IIf(IsDBNull(.Rows(0).Item("FileDownLoad")), 0, .Rows(0).Item("FileDownLoad"))
                FileDownLoadLevel = IIf(IsDBNull(.Rows(0).Item("FileDownLoadLevel")), 0, .Rows(0).Item("FileDownLoadLevel"))
                FileUpload = IIf(IsDBNull(.Rows(0).Item("FileUpload")), 0, .Rows(0).Item("FileUpload"))
                ' The last assignment; each of the columns read above must exist in rsMain, or the
                ' first missing one aborts the fill and leaves later properties unchanged.
                FileUploadLevel = IIf(IsDBNull(.Rows(0).Item("FileUploadLevel")), 0, .Rows(0).Item("FileUploadLevel"))

            End With

        Catch ex As Exception

            ' Rethrows the exception built by LANVOVEXError, so callers never see the bare exception
            ' from a bad column or conversion.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try

    End Sub

    ''' <summary>
    ''' Copies every property into the first row of rsMain, column by column. Rows(0) must exist: on
    ''' an empty table the first line throws IndexOutOfRangeException, wrapped by LANVOVEXError. Call
    ''' GetRecord successfully before saving.
    ''' </summary>
    Private Sub FillRs()

        Try

            With rsMain

                ' Either arm of the IIf yields the property's numeric value, so the column
                ' receives that value: TouchScreen 0 stores 0 and TouchScreen 3 stores 3. Every
                ' write goes to Rows(0), whichever row that is.
                .Rows(0).Item("TouchScreen") = IIf(TouchScreen = 0, 0, TouchScreen)
                .Rows(0).Item("CallCentre") = IIf(CallCentre = 0, 0, CallCentre)
                .Rows(0).Item("eBanking") = IIf(eBanking = 0, 0, eBanking)
                ' The Rat property is written to the RAT column, the same pairing FillProperties
                ' reads from.
                .Rows(0).Item("RAT") = IIf(Rat = 0, 0, Rat)
                .Rows(0).Item("TeleBanking") = IIf(TeleBanking = 0, 0, TeleBanking)
                .Rows(0).Item("MobileBanking") = IIf(MobileBanking = 0, 0, MobileBanking)
                .Rows(0).Item("POS") = IIf(POS = 0, 0, POS)
                .Rows(0).Item("ATM") = IIf(ATM = 0, 0, ATM)
                .Rows(0).Item("Trn2GroupAcs") = IIf(Trn2GroupAcs = 0, 0, Trn2GroupAcs)
                ' Limit values pass through as Decimal; a zero limit is written through the
                ' Integer 0 arm of the IIf.
                .Rows(0).Item("Trn2GroupLimit") = IIf(Trn2GroupLimit = 0, 0, Trn2GroupLimit)
                .Rows(0).Item("Trn2GroupLevel") = IIf(Trn2GroupLevel = 0, 0, Trn2GroupLevel)
                .Rows(0).Item("Trn2OtherAcs") = IIf(Trn2OtherAcs = 0, 0, Trn2OtherAcs)
                .Rows(0).Item("Trn2OtherLimit") = IIf(Trn2OtherLimit = 0, 0, Trn2OtherLimit)
                .Rows(0).Item("Trn2OtherLevel") = IIf(Trn2OtherLevel = 0, 0, Trn2OtherLevel)
                .Rows(0).Item("Trn2UtililtyAcs") = IIf(Trn2UtililtyAcs = 0, 0, Trn2UtililtyAcs)
                .Rows(0).Item("Trn2UtililtyLimit") = IIf(Trn2UtililtyLimit = 0, 0, Trn2UtililtyLimit)
                .Rows(0).Item("Trn2UtililtyLevel") = IIf(Trn2UtililtyLevel = 0, 0, Trn2UtililtyLevel)
                .Rows(0).Item("Trn2GovtAcs") = IIf(Trn2GovtAcs = 0, 0, Trn2GovtAcs)
                .Rows(0).Item("Trn2GovtLimit") = IIf(Trn2GovtLimit = 0, 0, Trn2GovtLimit)
                .Rows(0).Item("Trn2GovtLevel") = IIf(Trn2GovtLevel = 0, 0, Trn2GovtLevel)
                .Rows(0).Item("Trn2RDAcs") = IIf(Trn2RDAcs = 0, 0, Trn2RDAcs)
                .Rows(0).Item("Trn2RDLimit") = IIf(Trn2RDLimit = 0, 0, Trn2RDLimit)
                .Rows(0).Item("Trn2RDLevel") = IIf(Trn2RDLevel = 0, 0, Trn2RDLevel)
                .Rows(0).Item("Trn2FDAcs") = IIf(Trn2FDAcs = 0, 0, Trn2FDAcs)
                .Rows(0).Item("Trn2FDLimit") = IIf(Trn2FDLimit = 0, 0, Trn2FDLimit)
                .Rows(0).Item("Trn2FDLevel") = IIf(Trn2FDLevel = 0, 0, Trn2FDLevel)
                .Rows(0).Item("TDIntTransfer") = IIf(TDIntTransfer = 0, 0, TDIntTransfer)
                .Rows(0).Item("TDIntTransferLevel") = IIf(TDIntTransferLevel = 0, 0, TDIntTransferLevel)
                .Rows(0).Item("TDRenew") = IIf(TDRenew = 0, 0, TDRenew)
                .Rows(0).Item("TDRenewLevel") = IIf(TDRenewLevel = 0, 0, TDRenewLevel)
                .Rows(0).Item("DDIssue") = IIf(DDIssue = 0, 0, DDIssue)
                .Rows(0).Item("DDIssueLimit") = IIf(DDIssueLimit = 0, 0, DDIssueLimit)
                .Rows(0).Item("DDIssueLevel") = IIf(DDIssueLevel = 0, 0, DDIssueLevel)
                .Rows(0).Item("LockerRent") = IIf(LockerRent = 0, 0, LockerRent)
                .Rows(0).Item("LockerRentLevel") = IIf(LockerRentLevel = 0, 0, LockerRentLevel)
                .Rows(0).Item("StopPayment") = IIf(StopPayment = 0, 0, StopPayment)
                .Rows(0).Item("StopPaymentLevel") = IIf(StopPaymentLevel = 0, 0, StopPaymentLevel)
                .Rows(0).Item("ChqIssue") = IIf(ChqIssue = 0, 0, ChqIssue)
                .Rows(0).Item("ChqIssueLevel") = IIf(ChqIssueLevel = 0, 0, ChqIssueLevel)
                .Rows(0).Item("PartyStmt") = IIf(PartyStmt = 0, 0, PartyStmt)
                .Rows(0).Item("PartyStmtLevel") = IIf(PartyStmtLevel = 0, 0, PartyStmtLevel)
                .Rows(0).Item("FileDownLoad") = IIf(FileDownLoad = 0, 0, FileDownLoad)
                .Rows(0).Item("FileDownLoadLevel") = IIf(FileDownLoadLevel = 0, 0, FileDownLoadLevel)
                .Rows(0).Item("FileUpload") = IIf(FileUpload = 0, 0, FileUpload)
                ' Last write. If a column is missing, the writes before it stay in the row,
                ' because nothing here undoes them.
                .Rows(0).Item("FileUploadLevel") = IIf(FileUploadLevel = 0, 0, FileUploadLevel)

            End With

        Catch ex As Exception

            ' Covers a missing Rows(0) or a column absent from rsMain, for example an Insert into
            ' the initial columnless table that GetRecord never replaced.
            Throw LANVOVEXError(ex, "FillRs", g_modName)

        End Try

    End Sub

#End Region

#Region " Public Functions/Subroutines "

    ''' <summary>
    ''' Replaces rsMain with the table from dDelCnlHoRight.GetRecord. If that table has any row, it
    ''' loads row 0 into the properties and returns True. With no rows it returns False and leaves
    ''' every property at its previous value, while rsMain still becomes the empty table.
    ''' </summary>
    Public Function GetRecord(Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim rdb As New dDelCnlHoRight

        Try

            ' rdb is the data-layer object for this call only.
            rdb = New dDelCnlHoRight
            ' The empty string and Nothing are passed as given. rsMain now refers to the returned
            ' table, so any row inserted earlier by InsertUpdateRecord is no longer in rsMain.
            rsMain = rdb.GetRecord("", Nothing)

            ' Rows.Count is an Integer used as a condition: 0 is False and any positive count is
            ' True, so tables of 1 row and of 3 rows both load, from row 0 only.
            If rsMain.Rows.Count Then
                FillProperties()

                ' Returning here leaves the Try before rdb is set to Nothing.
                Return True
            End If

            ' Reached only when the table has no rows. The function then ends without a Return and
            ' yields False, the Boolean default.
            rdb = Nothing

        Catch ex As Exception

            ' An exception already wrapped by FillProperties passes through LANVOVEXError a second
            ' time here, this time tagged GetRecord.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' Writes the current properties into rsMain and passes the table to
    ''' dDelCnlHoRight.InsertUpdateRecord, returning its result. UpdateMode is passed ByRef but only
    ''' read. Any mode other than Insert writes over the existing Rows(0), so that row must come
    ''' from a successful GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim blnReturn As Boolean
        Dim ndr As DataRow
        Dim rdb As New dDelCnlHoRight

        Try
            rdb = New dDelCnlHoRight
            ' rsMain starts as a New DataTable, so it is Nothing here only if an earlier
            ' data-layer call returned Nothing.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                ' The Boolean result is discarded. When no row came back, a non-Insert update then
                ' fails in FillRs on Rows(0), and an Insert goes ahead with an empty table.
                GetRecord()
            End If

            ' Only the Insert mode adds a row; every other mode updates in place.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ndr = rsMain.NewRow()
                ' Placing the new row at index 0 makes FillRs, which writes only Rows(0), fill the
                ' new row. A row already loaded moves to index 1 and stays in the table, so one
                ' loaded row plus the insert gives Rows.Count 2.
                rsMain.Rows.InsertAt(ndr, 0)
            End If

            ' Must run after the optional insert, so that Rows(0) is the row meant to receive the
            ' values.
            FillRs()
            ' The whole table is passed, so any other row in it, such as a loaded row behind an
            ' inserted one, goes along too. The Boolean comes straight from the data layer.
            blnReturn = rdb.InsertUpdateRecord(rsMain)

            rdb = Nothing

            If blnReturn = True Then
            End If
            ' Returns the data layer's result unchanged; True or False here only reflects what
            ' rdb.InsertUpdateRecord reported.
            Return blnReturn
        Catch ex As Exception

            ' Wraps failures from GetRecord, FillRs and the data layer, some of which
            ' LANVOVEXError has already wrapped once.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

        End Try

    End Function

#End Region

End Class
