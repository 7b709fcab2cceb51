' Keeps one account's delivery-channel permission row and works out the approval level and amount
' limit for a requested service. It also signs in a channel user against the customer's three
' credential slots. GetRecord loads the row into rsMain through dDeliveryChannelRights and copies
' it into the backing fields with FillProperties. InsertUpdateRecord goes the other way: FillRs
' copies the properties into row 0 of rsMain, and the table is then handed back to the data layer.
' CheckUser works from bAccounts, bCustomer and bCustomerDelChnls rather than this row. GetLimits
' reloads this account's row and caps it by the head-office record in bDelCnlHoRights, reporting
' refusals through ErrorStr and WarningStr instead of exceptions.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' State belongs to the instance. Each GetRecord overwrites rsMain and the backing fields, and
''' GetLimits calls GetRecord itself, so one instance holds one account's row at a time.
''' </summary>
Public Class bDeliveryChannelRights
    Inherits BusinessCommon

    ''' <summary>
    ''' Module identifier passed with each method name to LANVOVEXError, so a wrapped exception
    ''' carries the place it came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDeliveryChannelRights"

    ''' <summary>
    ''' Customer key copied from the CustNo column. CheckUser does not use it and works from its own
    ''' pCustId argument instead.
    ''' </summary>
    Private mvarCustNo As Integer
    ''' <summary>
    ''' Account number is held as a Double, matching the pAcNo parameters of GetRecord, CheckUser
    ''' and GetLimits and the AcNo column it is read from.
    ''' </summary>
    Private mvarAcno As Double
    ''' <summary>
    ''' Three user slots, each a level name, a password and an access date. FillProperties and
    ''' FillRs never touch them, so they hold only what a caller assigns.
    ''' </summary>
    Private mvarLevel1 As String
    Private mvarPwd1 As String
    Private mvarAccessDate1 As Object
    Private mvarLevel2 As String
    Private mvarPwd2 As String
    Private mvarAccessDate2 As Object
    Private mvarLevel3 As String
    Private mvarPwd3 As String
    Private mvarAccessDate3 As Object
    ''' <summary>
    ''' Channel switches stored as Short. They move to and from same-named columns, but no method in
    ''' this class tests them.
    ''' </summary>
    Private mvarTouchScreen As Short
    Private mvarCallCentre As Short
    Private mvareBanking As Short
    Private mvarRAT As Short
    Private mvarTeleBanking As Short
    Private mvarMobileBanking As Short
    Private mvarPOS As Short
    Private mvarATM As Short
    ''' <summary>
    ''' Each Trn2 service has a triple: the Acs switch (0 makes GetLimits refuse the option), an
    ''' amount limit, and an approval level. GetLimits lowers the level and limit to the head-office
    ''' values when those are smaller.
    ''' </summary>
    Private mvarTrn2GroupAcs As Short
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
    ''' Term-deposit, locker, stop-payment, cheque, statement and file services keep only a switch
    ''' and a level. GetLimits reports a limit of 0 for them.
    ''' </summary>
    Private mvarTDIntTransfer As Short
    Private mvarTDIntTransferLevel As Short
    Private mvarTDRenew As Short
    Private mvarTDRenewLevel As Short
    ''' <summary>
    ''' DD issue is the one non-transfer service that also carries an amount limit, so GetLimits
    ''' caps it the same way as the Trn2 services.
    ''' </summary>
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
    ''' Public message fields. CheckUser clears ErrorStr, and GetLimits clears both before filling
    ''' them with resource messages. Callers read them after a False return, or for warnings after a
    ''' True one.
    ''' </summary>
    Public ErrorStr As String
    Public WarningStr As String
    ''' <summary>
    ''' Table from the last GetRecord. Only row 0 is read by FillProperties and written by FillRs,
    ''' while InsertUpdateRecord passes the whole table to the data layer.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Filled from the CustNo column by FillProperties and written back to it by FillRs.
    ''' </summary>
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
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

    Public Property Level1() As String
        Get
            Level1 = mvarLevel1
        End Get
        Set(ByVal value As String)
            mvarLevel1 = value
        End Set
    End Property

    Public Property Pwd1() As String
        Get
            Pwd1 = mvarPwd1
        End Get
        Set(ByVal value As String)
            mvarPwd1 = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, so whatever is assigned is stored as it is, with no conversion.
    ''' </summary>
    Public Property AccessDate1() As Object
        Get
            AccessDate1 = mvarAccessDate1
        End Get
        Set(ByVal value As Object)
            mvarAccessDate1 = value
        End Set
    End Property

    Public Property Level2() As String
        Get
            Level2 = mvarLevel2
        End Get
        Set(ByVal value As String)
            mvarLevel2 = value
        End Set
    End Property

    Public Property Pwd2() As String
        Get
            Pwd2 = mvarPwd2
        End Get
        Set(ByVal value As String)
            mvarPwd2 = value
        End Set
    End Property

    Public Property AccessDate2() As Object
        Get
            AccessDate2 = mvarAccessDate2
        End Get
        Set(ByVal value As Object)
            mvarAccessDate2 = value
        End Set
    End Property

    Public Property Level3() As String
        Get
            Level3 = mvarLevel3
        End Get
        Set(ByVal value As String)
            mvarLevel3 = value
        End Set
    End Property

    Public Property Pwd3() As String
        Get
            Pwd3 = mvarPwd3
        End Get
        Set(ByVal value As String)
            mvarPwd3 = value
        End Set
    End Property

    Public Property AccessDate3() As Object
        Get
            AccessDate3 = mvarAccessDate3
        End Get
        Set(ByVal value As Object)
            mvarAccessDate3 = value
        End Set
    End Property

    ''' <summary>
    ''' Assigned from the TouchScreen column, where a null becomes 0.
    ''' </summary>
    Public Property TouchScreen() As Short
        Get
            TouchScreen = mvarTouchScreen
        End Get
        Set(ByVal value As Short)
            mvarTouchScreen = value
        End Set
    End Property

    Public Property CallCentre() As Short
        Get
            CallCentre = mvarCallCentre
        End Get
        Set(ByVal value As Short)
            mvarCallCentre = value
        End Set
    End Property

    Public Property eBanking() As Short
        Get
            eBanking = mvareBanking
        End Get
        Set(ByVal value As Short)
            mvareBanking = value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the column named RAT in FillProperties and FillRs.
    ''' </summary>
    Public Property Rat() As Short
        Get
            Rat = mvarRAT
        End Get
        Set(ByVal value As Short)
            mvarRAT = value
        End Set
    End Property

    Public Property TeleBanking() As Short
        Get
            TeleBanking = mvarTeleBanking
        End Get
        Set(ByVal value As Short)
            mvarTeleBanking = value
        End Set
    End Property

    Public Property MobileBanking() As Short
        Get
            MobileBanking = mvarMobileBanking
        End Get
        Set(ByVal value As Short)
            mvarMobileBanking = value
        End Set
    End Property

    Public Property POS() As Short
        Get
            POS = mvarPOS
        End Get
        Set(ByVal value As Short)
            mvarPOS = value
        End Set
    End Property

    Public Property ATM() As Short
        Get
            ATM = mvarATM
        End Get
        Set(ByVal value As Short)
            mvarATM = value
        End Set
    End Property

    ''' <summary>
    ''' GetLimits reads the backing field rather than this property. Any nonzero value lets the
    ''' TRN2GROUP option through.
    ''' </summary>
    Public Property Trn2GroupAcs() As Short
        Get
            Trn2GroupAcs = mvarTrn2GroupAcs
        End Get
        Set(ByVal value As Short)
            mvarTrn2GroupAcs = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal amount. GetLimits returns the smaller of this and the head-office Trn2GroupLimit.
    ''' </summary>
    Public Property Trn2GroupLimit() As Decimal
        Get
            Trn2GroupLimit = mvarTrn2GroupLimit
        End Get
        Set(ByVal value As Decimal)
            mvarTrn2GroupLimit = value
        End Set
    End Property

    Public Property Trn2GroupLevel() As Short
        Get
            Trn2GroupLevel = mvarTrn2GroupLevel
        End Get
        Set(ByVal value As Short)
            mvarTrn2GroupLevel = value
        End Set
    End Property

    Public Property Trn2OtherAcs() As Short
        Get
            Trn2OtherAcs = mvarTrn2OtherAcs
        End Get
        Set(ByVal value As Short)
            mvarTrn2OtherAcs = value
        End Set
    End Property

    Public Property Trn2OtherLimit() As Decimal
        Get
            Trn2OtherLimit = mvarTrn2OtherLimit
        End Get
        Set(ByVal value As Decimal)
            mvarTrn2OtherLimit = value
        End Set
    End Property

    Public Property Trn2OtherLevel() As Short
        Get
            Trn2OtherLevel = mvarTrn2OtherLevel
        End Get
        Set(ByVal value As Short)
            mvarTrn2OtherLevel = value
        End Set
    End Property

    ''' <summary>
    ''' The Trn2Utililty names match the column names used in FillProperties and FillRs, so renaming
    ''' one side alone would break the column mapping.
    ''' </summary>
    Public Property Trn2UtililtyAcs() As Short
        Get
            Trn2UtililtyAcs = mvarTrn2UtililtyAcs
        End Get
        Set(ByVal value As Short)
            mvarTrn2UtililtyAcs = value
        End Set
    End Property

    Public Property Trn2UtililtyLimit() As Decimal
        Get
            Trn2UtililtyLimit = mvarTrn2UtililtyLimit
        End Get
        Set(ByVal value As Decimal)
            mvarTrn2UtililtyLimit = value
        End Set
    End Property

    Public Property Trn2UtililtyLevel() As Short
        Get
            Trn2UtililtyLevel = mvarTrn2UtililtyLevel
        End Get
        Set(ByVal value As Short)
            mvarTrn2UtililtyLevel = value
        End Set
    End Property

    Public Property Trn2GovtAcs() As Short
        Get
            Trn2GovtAcs = mvarTrn2GovtAcs
        End Get
        Set(ByVal value As Short)
            mvarTrn2GovtAcs = value
        End Set
    End Property

    Public Property Trn2GovtLimit() As Decimal
        Get
            Trn2GovtLimit = mvarTrn2GovtLimit
        End Get
        Set(ByVal value As Decimal)
            mvarTrn2GovtLimit = value
        End Set
    End Property

    Public Property Trn2GovtLevel() As Short
        Get
            Trn2GovtLevel = mvarTrn2GovtLevel
        End Get
        Set(ByVal value As Short)
            mvarTrn2GovtLevel = value
        End Set
    End Property

    Public Property Trn2RDAcs() As Short
        Get
            Trn2RDAcs = mvarTrn2RDAcs
        End Get
        Set(ByVal value As Short)
            mvarTrn2RDAcs = value
        End Set
    End Property

    Public Property Trn2RDLimit() As Decimal
        Get
            Trn2RDLimit = mvarTrn2RDLimit
        End Get
        Set(ByVal value As Decimal)
            mvarTrn2RDLimit = value
        End Set
    End Property

    Public Property Trn2RDLevel() As Short
        Get
            Trn2RDLevel = mvarTrn2RDLevel
        End Get
        Set(ByVal value As Short)
            mvarTrn2RDLevel = value
        End Set
    End Property

    Public Property Trn2FDAcs() As Short
        Get
            Trn2FDAcs = mvarTrn2FDAcs
        End Get
        Set(ByVal value As Short)
            mvarTrn2FDAcs = value
        End Set
    End Property

    Public Property Trn2FDLimit() As Decimal
        Get
            Trn2FDLimit = mvarTrn2FDLimit
        End Get
        Set(ByVal value As Decimal)
            mvarTrn2FDLimit = value
        End Set
    End Property

    Public Property Trn2FDLevel() As Short
        Get
            Trn2FDLevel = mvarTrn2FDLevel
        End Get
        Set(ByVal value As Short)
            mvarTrn2FDLevel = value
        End Set
    End Property

    Public Property TDIntTransfer() As Short
        Get
            TDIntTransfer = mvarTDIntTransfer
        End Get
        Set(ByVal value As Short)
            mvarTDIntTransfer = value
        End Set
    End Property

    Public Property TDIntTransferLevel() As Short
        Get
            TDIntTransferLevel = mvarTDIntTransferLevel
        End Get
        Set(ByVal value As Short)
            mvarTDIntTransferLevel = value
        End Set
    End Property

    Public Property TDRenew() As Short
        Get
            TDRenew = mvarTDRenew
        End Get
        Set(ByVal value As Short)
            mvarTDRenew = value
        End Set
    End Property

    Public Property TDRenewLevel() As Short
        Get
            TDRenewLevel = mvarTDRenewLevel
        End Get
        Set(ByVal value As Short)
            mvarTDRenewLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Nonzero enables the DDISSUE option in GetLimits.
    ''' </summary>
    Public Property DDIssue() As Short
        Get
            DDIssue = mvarDDIssue
        End Get
        Set(ByVal value As Short)
            mvarDDIssue = value
        End Set
    End Property

    Public Property DDIssueLimit() As Decimal
        Get
            DDIssueLimit = mvarDDIssueLimit
        End Get
        Set(ByVal value As Decimal)
            mvarDDIssueLimit = value
        End Set
    End Property

    Public Property DDIssueLevel() As Short
        Get
            DDIssueLevel = mvarDDIssueLevel
        End Get
        Set(ByVal value As Short)
            mvarDDIssueLevel = value
        End Set
    End Property

    Public Property LockerRent() As Short
        Get
            LockerRent = mvarLockerRent
        End Get
        Set(ByVal value As Short)
            mvarLockerRent = value
        End Set
    End Property

    Public Property LockerRentLevel() As Short
        Get
            LockerRentLevel = mvarLockerRentLevel
        End Get
        Set(ByVal value As Short)
            mvarLockerRentLevel = value
        End Set
    End Property

    Public Property StopPayment() As Short
        Get
            StopPayment = mvarStopPayment
        End Get
        Set(ByVal value As Short)
            mvarStopPayment = value
        End Set
    End Property

    Public Property StopPaymentLevel() As Short
        Get
            StopPaymentLevel = mvarStopPaymentLevel
        End Get
        Set(ByVal value As Short)
            mvarStopPaymentLevel = value
        End Set
    End Property

    Public Property ChqIssue() As Short
        Get
            ChqIssue = mvarChqIssue
        End Get
        Set(ByVal value As Short)
            mvarChqIssue = value
        End Set
    End Property

    Public Property ChqIssueLevel() As Short
        Get
            ChqIssueLevel = mvarChqIssueLevel
        End Get
        Set(ByVal value As Short)
            mvarChqIssueLevel = value
        End Set
    End Property

    Public Property PartyStmt() As Short
        Get
            PartyStmt = mvarPartyStmt
        End Get
        Set(ByVal value As Short)
            mvarPartyStmt = value
        End Set
    End Property

    Public Property PartyStmtLevel() As Short
        Get
            PartyStmtLevel = mvarPartyStmtLevel
        End Get
        Set(ByVal value As Short)
            mvarPartyStmtLevel = value
        End Set
    End Property

    Public Property FileDownLoad() As Short
        Get
            FileDownLoad = mvarFileDownLoad
        End Get
        Set(ByVal value As Short)
            mvarFileDownLoad = value
        End Set
    End Property

    Public Property FileDownLoadLevel() As Short
        Get
            FileDownLoadLevel = mvarFileDownLoadLevel
        End Get
        Set(ByVal value As Short)
            mvarFileDownLoadLevel = value
        End Set
    End Property

    Public Property FileUpload() As Short
        Get
            FileUpload = mvarFileUpload
        End Get
        Set(ByVal value As Short)
            mvarFileUpload = value
        End Set
    End Property

    Public Property FileUploadLevel() As Short
        Get
            FileUploadLevel = mvarFileUploadLevel
        End Get
        Set(ByVal value As Short)
            mvarFileUploadLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into 0. It needs at least
    ''' one row; GetRecord calls it only after checking the row count.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain
                ' Each line follows one pattern. IsDBNull picks 0 for a null column; otherwise the
                ' column value is converted to the property's type implicitly, which Option Strict
                ' Off allows.
                CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                Acno = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                TouchScreen = IIf(IsDBNull(.Rows(0).Item("TouchScreen")), 0, .Rows(0).Item("TouchScreen"))
                CallCentre = IIf(IsDBNull(.Rows(0).Item("CallCentre")), 0, .Rows(0).Item("CallCentre"))
                eBanking = IIf(IsDBNull(.Rows(0).Item("eBanking")), 0, .Rows(0).Item("eBanking"))
                Rat = IIf(IsDBNull(.Rows(0).Item("RAT")), 0, .Rows(0).Item("RAT"))
                TeleBanking = IIf(IsDBNull(.Rows(0).Item("TeleBanking")), 0, .Rows(0).Item("TeleBanking"))
                MobileBanking = IIf(IsDBNull(.Rows(0).Item("MobileBanking")), 0, .Rows(0).Item("MobileBanking"))
                POS = IIf(IsDBNull(.Rows(0).Item("POS")), 0, .Rows(0).Item("POS"))
                ATM = IIf(IsDBNull(.Rows(0).Item("ATM")), 0, .Rows(0).Item("ATM"))
                Trn2GroupAcs = IIf(IsDBNull(.Rows(0).Item("Trn2GroupAcs")), 0, .Rows(0).Item("Trn2GroupAcs"))
                ' Limits land in Decimal properties. A null Trn2GroupLimit becomes 0, and
                ' GetLimits then returns 0, because the head-office comparison only replaces the
                ' value with a smaller one.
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
                FileUploadLevel = IIf(IsDBNull(.Rows(0).Item("FileUploadLevel")), 0, .Rows(0).Item("FileUploadLevel"))
            End With

        Catch ex As Exception
            ' Any failure is rethrown wrapped with this method's name, such as a column missing
            ' from the table or a value that will not convert.
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes every property back into row 0 of rsMain. The row must already exist: the loaded row
    ''' for an update, or the one inserted by InsertUpdateRecord for an insert.
    ''' </summary>
    Private Sub FillRs()

        Try

            With rsMain
                ' IIf(x = 0, 0, x) yields x in both branches, so each column simply receives its
                ' property value, and a 0 property is written as 0 rather than DBNull.
                .Rows(0).Item("CustNo") = IIf(CustNo = 0, 0, CustNo)
                ' AcNo column receives the Double account number held in Acno.
                .Rows(0).Item("AcNo") = IIf(Acno = 0, 0, Acno)
                .Rows(0).Item("TouchScreen") = IIf(TouchScreen = 0, 0, TouchScreen)
                .Rows(0).Item("CallCentre") = IIf(CallCentre = 0, 0, CallCentre)
                .Rows(0).Item("eBanking") = IIf(eBanking = 0, 0, eBanking)
                .Rows(0).Item("RAT") = IIf(Rat = 0, 0, Rat)
                .Rows(0).Item("TeleBanking") = IIf(TeleBanking = 0, 0, TeleBanking)
                .Rows(0).Item("MobileBanking") = IIf(MobileBanking = 0, 0, MobileBanking)
                .Rows(0).Item("POS") = IIf(POS = 0, 0, POS)
                .Rows(0).Item("ATM") = IIf(ATM = 0, 0, ATM)
                .Rows(0).Item("Trn2GroupAcs") = IIf(Trn2GroupAcs = 0, 0, Trn2GroupAcs)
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
                .Rows(0).Item("FileUploadLevel") = IIf(FileUploadLevel = 0, 0, FileUploadLevel)
            End With

        Catch ex As Exception
            ' Errors such as a missing row or column are wrapped with this method's name.
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the rights row for pAcNo and returns True when one exists. With no row the function
    ''' falls through to its default of False; rsMain then holds the empty table while the
    ''' properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dDChnlRights As dDeliveryChannelRights

        Try

            ' A fresh data object is made per call. Its result replaces whatever rsMain held, even
            ' when that result has no rows.
            dDChnlRights = New dDeliveryChannelRights
            rsMain = dDChnlRights.GetRecord(pAcNo)

            ' Only a non-empty result refreshes the properties, so a failed lookup leaves earlier
            ' values in place for any caller that ignores the return value.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If


            ' Reached only on the no-row path, because the success branch returns first.
            dDChnlRights = Nothing

        Catch ex As Exception
            ' Data-layer or conversion errors are wrapped with this method's name.
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Saves the properties through the data layer. Insert mode adds a new row at index 0 first;
    ''' update mode overwrites row 0 as loaded. The data layer's Boolean result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim dDChnlRights As dDeliveryChannelRights

        Try
            dDChnlRights = New dDeliveryChannelRights

            ' With no earlier GetRecord, a load for account 0 gives rsMain the table shape the
            ' data layer returns, so FillRs has named columns to write. The New DataTable is
            ' replaced by that call.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Me.GetRecord(0)
            End If
            ' Insert places a fresh row from the same table at index 0, so FillRs fills it. In
            ' update mode Rows(0) must already exist from a successful GetRecord, or FillRs
            ' throws.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.InsertAt(rsMain.NewRow, 0)
            End If

            ' Order matters: the row has to exist before FillRs runs, and FillRs has to run before
            ' the table is handed over.
            FillRs()
            ' The data layer receives the whole table and decides what to write; its result
            ' becomes the function value.
            InsertUpdateRecord = dDChnlRights.InsertUpdateRecord(rsMain)

            dDChnlRights = Nothing
            If InsertUpdateRecord Then

            End If

        Catch ex As Exception
            ' Failures in FillRs or the data layer are wrapped with this method's name.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Signs in a channel user for a customer. pCustId, pLevel and pBrCode are passed by reference:
    ''' pCustId is filled from the account when given as 0, pBrCode comes from the customer record,
    ''' and pLevel gets 1, 2 or 3 for the matching slot. Returns True only when every step passes;
    ''' otherwise it returns False with ErrorStr set.
    ''' </summary>
    Public Function CheckUser(ByVal pChannelID As EnumClass.eDeliveryChannels, ByRef pCustId As Short, ByVal pAcNo As Double, ByVal pUID As String, ByVal pPWD As String, ByRef pLevel As Short, ByRef pBrCode As Integer) As Boolean
        Dim bAcs As bAccounts
        Dim bCustDelChan As bCustomerDelChnls
        Dim bCustomer As bCustomer


        Try

            ' Cleared first, so after a successful call ErrorStr is empty whatever an earlier call
            ' left there.
            ErrorStr = ""

            ' The account lookup runs only when no customer is given but an account is. When both
            ' are 0, the code goes on to look up customer 0.
            If pCustId = 0 And pAcNo <> 0 Then
                bAcs = New bAccounts
                ' The found account's customer number is written back into the caller's pCustId
                ' and used for the later lookups.
                If bAcs.GetRecord(pAcNo, Nothing, 0, 0, True, True) Then
                    pCustId = bAcs.CustomerNumber
                Else
                    ErrorStr = "Wrong account number"
                    ' The resource text replaces the literal assigned just before it, so the
                    ' caller receives the Msg0469 message.
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0469")
                    ' Jumps past the success assignment, so the function returns False.
                    GoTo CleanUp
                End If
            End If

            bCustDelChan = New bCustomerDelChnls
            bCustomer = New bCustomer

            bCustomer = New bCustomer
            ' The customer must exist to supply the branch code. A missing customer gives the same
            ' Msg0469 key as a wrong account.
            If bCustomer.GetRecord(pCustId) Then
                pBrCode = bCustomer.BranchCode
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0469")
                GoTo CleanUp
            End If

            bCustDelChan = New bCustomerDelChnls
            With bCustDelChan
                ' Credentials are keyed by customer. When the customer has no record, the result
                ' is Msg0472.
                If .GetRecord(pCustId) Then
                    ' Both sides are trimmed and upper-cased, so an ID of ' teller ' matches a
                    ' stored 'TELLER'. Slot 1 is tried first and is compared even when blank.
                    If Trim(UCase(.Level1)) = Trim(UCase(pUID)) Then
                        ' Password uses the same trimming and case folding; a mismatch gives
                        ' Msg0470.
                        If Trim(UCase(.Password1)) = Trim(UCase(pPWD)) Then
                            pLevel = 1
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0470")
                            GoTo CleanUp
                        End If
                    ElseIf Trim(.Level2) <> "" AndAlso Trim(UCase(.Level2)) = Trim(UCase(pUID)) Then
                        If Trim(UCase(.Password2)) = Trim(UCase(pPWD)) Then
                            pLevel = 2
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0470")
                            GoTo CleanUp
                        End If
                    ElseIf Trim(.Level3) <> "" AndAlso Trim(UCase(.Level3)) = Trim(UCase(pUID)) Then
                        If Trim(UCase(.Password3)) = Trim(UCase(pPWD)) Then
                            pLevel = 3
                        Else
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0470")
                            GoTo CleanUp
                        End If
                    Else
                        ' No slot matched the ID, which gives Msg0471.
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0471")
                        GoTo CleanUp
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0472")
                    GoTo CleanUp
                End If
            End With

            ' Success leaves here directly, skipping CleanUp; the local references simply go out
            ' of scope.
            CheckUser = True
            Exit Function

' Shared exit for every failure above; the function value is still False at this point.
CleanUp:
            bCustomer = Nothing
            bCustDelChan = Nothing
            bAcs = Nothing

        Catch ex As Exception
            ' Lookup failures in the account, customer or credential objects are wrapped with this
            ' method's name.
            Throw LANVOVEXError(ex, "CheckUser", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Works out the approval level and amount limit for one service option on one account. The
    ''' account's own setting is capped by the head-office record, so pLevel and pLimit each become
    ''' the smaller of the two. Returns True when the option was handled, or False with ErrorStr set
    ''' when a record is missing or the account has the service switched off.
    ''' </summary>
    Public Function GetLimits(ByVal pChannelID As EnumClass.eDeliveryChannels, ByVal pDelChnlOpts As EnumClass.eDeliveryChnlOpts, ByVal pAcNo As Double, ByVal pUsrLevel As Short, ByRef pLimit As Decimal, ByRef pLevel As Short) As Boolean
        Dim bDChnlHoRights As bDelCnlHoRights

        Try

            ' Both messages are reset so WarningStr is empty when nothing gets lowered.
            ErrorStr = ""
            WarningStr = ""

            bDChnlHoRights = New bDelCnlHoRights

            bDChnlHoRights = New bDelCnlHoRights

            With bDChnlHoRights
                ' Head-office rights load first. Me.GetRecord then replaces this instance's rsMain
                ' and properties with the row for pAcNo, so any unsaved property changes are lost.
                If .GetRecord(Nothing) Then
                    If Me.GetRecord(pAcNo) Then
                        Select Case pDelChnlOpts
                            Case EnumClass.eDeliveryChnlOpts.TRN2GROUP
                                ' A 0 switch refuses the option: Msg0473 and a False return, with
                                ' pLevel and pLimit left as passed in.
                                If Me.mvarTrn2GroupAcs = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTrn2GroupLevel
                                pLimit = Me.mvarTrn2GroupLimit

                                ' Example: an account level of 3 and limit of 50000, against a
                                ' head-office level of 2 and limit of 20000, gives pLevel 2,
                                ' pLimit 20000, and WarningStr holding the Msg0474 text, a '|',
                                ' then the Msg0475 text.
                                If .Trn2GroupLevel < pLevel Then
                                    pLevel = .Trn2GroupLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                ' The limit warning is appended after a '|', so when only the
                                ' limit is lowered WarningStr starts with '|'. With a head-office
                                ' limit of 80000, the account's 50000 stands and no limit warning
                                ' is added.
                                If .Trn2GroupLimit < pLimit Then
                                    pLimit = .Trn2GroupLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Same switch check and level-and-limit capping as the group case,
                            ' using the TRN2OTHER fields.
                            Case EnumClass.eDeliveryChnlOpts.TRN2OTHER
                                If Me.mvarTrn2OtherAcs = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTrn2OtherLevel
                                pLimit = Me.mvarTrn2OtherLimit

                                If .Trn2OtherLevel < pLevel Then
                                    pLevel = .Trn2OtherLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                If .Trn2OtherLimit < pLimit Then
                                    pLimit = .Trn2OtherLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Utility transfers use the Trn2Utililty fields and the head-office
                            ' properties of the same name.
                            Case EnumClass.eDeliveryChnlOpts.TRN2UTILITY
                                If Me.mvarTrn2UtililtyAcs = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTrn2UtililtyLevel
                                pLimit = Me.mvarTrn2UtililtyLimit

                                If .Trn2UtililtyLevel < pLevel Then
                                    pLevel = .Trn2UtililtyLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                If .Trn2UtililtyLimit < pLimit Then
                                    pLimit = .Trn2UtililtyLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Same capping pattern, using the Trn2Govt fields.
                            Case EnumClass.eDeliveryChnlOpts.TRN2GOVT
                                If Me.mvarTrn2GovtAcs = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTrn2GovtLevel
                                pLimit = Me.mvarTrn2GovtLimit

                                If .Trn2GovtLevel < pLevel Then
                                    pLevel = .Trn2GovtLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                If .Trn2GovtLimit < pLimit Then
                                    pLimit = .Trn2GovtLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Same capping pattern, using the Trn2RD fields.
                            Case EnumClass.eDeliveryChnlOpts.TRN2RD
                                If Me.mvarTrn2RDAcs = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTrn2RDLevel
                                pLimit = Me.mvarTrn2RDLimit

                                If .Trn2RDLevel < pLevel Then
                                    pLevel = .Trn2RDLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                If .Trn2RDLimit < pLimit Then
                                    pLimit = .Trn2RDLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Same capping pattern, using the Trn2FD fields.
                            Case EnumClass.eDeliveryChnlOpts.TRN2FD
                                If Me.mvarTrn2FDAcs = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTrn2FDLevel
                                pLimit = Me.mvarTrn2FDLimit

                                If .Trn2FDLevel < pLevel Then
                                    pLevel = .Trn2FDLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                If .Trn2FDLimit < pLimit Then
                                    pLimit = .Trn2FDLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Options without an amount cap set pLimit to 0 and cap only the
                            ' level, so the only warning that can appear is Msg0474.
                            Case EnumClass.eDeliveryChnlOpts.TDINTTRANSFER
                                If Me.mvarTDIntTransfer = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTDIntTransferLevel
                                pLimit = 0

                                If .TDIntTransferLevel < pLevel Then
                                    pLevel = .TDIntTransferLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            Case EnumClass.eDeliveryChnlOpts.TDRENEW
                                If Me.mvarTDRenew = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarTDRenewLevel
                                pLimit = 0

                                If .TDRenewLevel < pLevel Then
                                    pLevel = .TDRenewLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            ' DD issue caps both level and limit, like the transfer options.
                            Case EnumClass.eDeliveryChnlOpts.DDISSUE
                                If Me.mvarDDIssue = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarDDIssueLevel
                                pLimit = Me.mvarDDIssueLimit

                                If .DDIssueLevel < pLevel Then
                                    pLevel = .DDIssueLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                                If .DDIssueLimit < pLimit Then
                                    pLimit = .DDIssueLimit
                                    WarningStr = WarningStr & "|" & GetBusinessMessage(BusinessResource.CommonResource, "Msg0475")
                                End If

                            ' Locker rent, stop payment, cheque issue, party statement and both
                            ' file options below follow the same level-only pattern.
                            Case EnumClass.eDeliveryChnlOpts.LOCKERRENT
                                If Me.mvarLockerRent = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarLockerRentLevel
                                pLimit = 0

                                If .LockerRentLevel < pLevel Then
                                    pLevel = .LockerRentLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            Case EnumClass.eDeliveryChnlOpts.STOPPAYMENT
                                If Me.mvarStopPayment = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarStopPaymentLevel
                                pLimit = 0

                                If .StopPaymentLevel < pLevel Then
                                    pLevel = .StopPaymentLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            Case EnumClass.eDeliveryChnlOpts.CHQISSUE
                                If Me.mvarChqIssue = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarChqIssueLevel
                                pLimit = 0

                                If .ChqIssueLevel < pLevel Then
                                    pLevel = .ChqIssueLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            Case EnumClass.eDeliveryChnlOpts.PARTYSTMT
                                If Me.mvarPartyStmt = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarPartyStmtLevel
                                pLimit = 0

                                If .PartyStmtLevel < pLevel Then
                                    pLevel = .PartyStmtLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            Case EnumClass.eDeliveryChnlOpts.FILEDOWNLOAD
                                If Me.mvarFileDownLoad = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarFileDownLoadLevel
                                pLimit = 0

                                If .FileDownLoadLevel < pLevel Then
                                    pLevel = .FileDownLoadLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            Case EnumClass.eDeliveryChnlOpts.FILEUPLOAD
                                If Me.mvarFileUpload = 0 Then
                                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0473")
                                    Exit Function
                                End If
                                pLevel = Me.mvarFileUploadLevel
                                pLimit = 0

                                If .FileUploadLevel < pLevel Then
                                    pLevel = .FileUploadLevel
                                    WarningStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0474")
                                End If

                            ' The seven agenda options skip both the switch check and the
                            ' head-office cap, giving level 3 and limit 0 in every case.
                            Case EnumClass.eDeliveryChnlOpts.AGENDA1, EnumClass.eDeliveryChnlOpts.AGENDA2, EnumClass.eDeliveryChnlOpts.AGENDA3, EnumClass.eDeliveryChnlOpts.AGENDA4, EnumClass.eDeliveryChnlOpts.AGENDA5, EnumClass.eDeliveryChnlOpts.AGENDA6, EnumClass.eDeliveryChnlOpts.AGENDA7
                                pLevel = 3
                                pLimit = 0

                            ' Any other option leaves pLevel and pLimit as passed in and still
                            ' returns True.
                            Case Else
                        End Select
                    Else
                        ' The account has no rights row, which gives Msg0476.
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0476")
                        Exit Function
                    End If
                Else
                    ' No head-office record gives Msg0477; this is checked before the account row
                    ' is loaded.
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0477")
                    Exit Function
                End If

            End With

            ' Reached after any handled option, including one whose level or limit was lowered
            ' with a warning.
            GetLimits = True

        Catch ex As Exception
            ' Failures in either record load are wrapped with this method's name.
            Throw LANVOVEXError(ex, "GetLimits", g_modName)
        End Try

    End Function

End Class
