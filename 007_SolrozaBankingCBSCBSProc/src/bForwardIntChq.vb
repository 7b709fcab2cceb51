' Generates and manages forward interest cheques for fixed deposits, and holds one such cheque
' record as properties. A single-row DataTable, rsMain, carries that record: GetRecord loads it
' and copies it into the properties, and InsertUpdateRecord copies the properties back before
' handing the table to the dForwardIntChq data layer. CreateFwdChq walks the fixed-deposit account
' types, and for each eligible type CreateCheques builds one cheque row per interest period per
' deposit, using Maturity for each amount, saves all rows in one call and then stamps the type's
' last run date. The remaining public methods pass list, authorisation and print requests through
' to the data layer, turning empty results into Nothing.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bForwardIntChq
    Inherits BusinessCommon

#Region "Member Variable Declaration"

    ''' <summary>
    ''' Module name passed to LANVOVEXError by every method when it wraps an exception.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bForwardBooking" 'BaseClass Name

    ''' <summary>
    ''' Backing fields for the cheque record; the trailing notes give the database column type,
    ''' while the VB types here are what FillProperties converts into.
    ''' </summary>
    Private mvarAuto As Integer ''CHAR(8) NOT NULL
	Private mvarAcno As Double ''CHAR(8) NOT NULL
	Private mvarDepositNo As Short ''TINYINT NOT NULL
	Private mvarChqGLAcNo As Double ''CHAR(8) NOT NULL
	Private mvarChequeNo As Integer ''CHAR(7) NOT NULL
	''' <summary>
	''' Date fields are Object so they can hold DBNull.Value when the column is null; FillRs writes
	''' them back unchanged.
	''' </summary>
	Private mvarChequeDate As Object ''DATETIME
	Private mvarChequeAmount As Decimal ''DECIMAL(14,2) NOT NULL
	Private mvarPrintDate As Object ''DATETIME
	Private mvarIssueOperator As Integer ''CHAR(5) NOT NULL
    Private mvarIssueOperator1 As String ''CHAR(5) NOT NULL
    Private mvarIssueSupervisor As Integer '' CHAR(5) NOT NULL
	Private mvarIsIssueAuthorised As Short ''CHAR(1) NOT NULL
	Private mvarPaidDate As Object ''DATETIME
	Private mvarPaidOperator As Integer ''CHAR(5) NULL
	Private mvarPaidSupervisor As Integer ''CHAR(5) NOT NULL
	Private mvarStatus As Short ''CHAR(1) NULL
    Private mvarPrintOperator As Integer ''CHAR(5) NULL
    Private mvarPrintSupervisor As Integer ''CHAR(5) NULL

    ' ********************** Interest Basis code *********************
    Private Const vcMonthly As Short = 1
    ''' <summary>
    ''' InterestFrequency codes 1 to 4; CreateCheques and Maturity map them to periods of 1, 3, 6
    ''' and 12 months.
    ''' </summary>
    Private Const vcQuaterly As Short = 2
    Private Const vcHalfYear As Short = 3
    Private Const vcYearly As Short = 4

    Private Const vcApply As Short = 1
    Private Const vcProvision As Short = 2

    Private Const vcFixedDeposit As String = "F"

    Private Const vcCumDeposit As Short = 1
    ''' <summary>
    ''' Compared with a deposit's InterestIndicator in Maturity: this value selects simple interest,
    ''' any other value compound interest.
    ''' </summary>
    Private Const vcNonCumDeposit As Short = 2

    ''' <summary>
    ''' Compared with a deposit's InterestReference in CreateCheques and with the IRef argument in
    ''' Maturity to select the special monthly formula.
    ''' </summary>
    Private Const vcYes As Byte = 1

    ' ********************** Interest Basis code End *********************

    Dim objAcMaster As New bAccountMaster
    Private objDeposit As New bDepositMaster
    ''' <summary>
    ''' Shared with CreateCheques: CreateFwdChq loads the current account type into it, and
    ''' CreateCheques reads its AlphaCode for progress messages, so CreateCheques relies on
    ''' CreateFwdChq having loaded it.
    ''' </summary>
    Dim objAcType As New bAccountType
    ''' <summary>
    ''' Holds the current cheque record in row 0; FillProperties reads that row and FillRs writes
    ''' it, so both need at least one row present.
    ''' </summary>
    Private rsMain As New DataTable

#End Region

#Region " Events Definition & Its Short discription "
    ''' <summary>
    ''' Raised by CreateCheques with a progress line naming the account and deposit before each
    ''' period's interest is computed.
    ''' </summary>
    Event InfoMsg(ByVal pMsg As String)
#End Region

#Region " Properties "

    Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property DepositNo() As Short
        Get
            DepositNo = mvarDepositNo
        End Get
        Set(ByVal Value As Short)
            mvarDepositNo = Value
        End Set
    End Property

    Public Property ChqGLAcNo() As Double
        Get
            ChqGLAcNo = mvarChqGLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarChqGLAcNo = Value
        End Set
    End Property
    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNo = Value
        End Set
    End Property

    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property
    Public Property ChequeAmount() As Decimal
        Get
            ChequeAmount = mvarChequeAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarChequeAmount = Value
        End Set
    End Property
    Public Property PrintDate() As Object
        Get
            PrintDate = mvarPrintDate
        End Get
        Set(ByVal Value As Object)
            mvarPrintDate = Value
        End Set
    End Property
    ''' <summary>
    ''' CreateCheques stamps this value on every generated cheque row, so set it before calling
    ''' CreateFwdChq.
    ''' </summary>
    Public Property IssueOperator() As Integer
        Get
            IssueOperator = mvarIssueOperator
        End Get
        Set(ByVal Value As Integer)
            mvarIssueOperator = Value
        End Set
    End Property

    Public Property IssueOperator1() As String
        Get
            IssueOperator1 = mvarIssueOperator1
        End Get
        Set(ByVal Value As String)
            mvarIssueOperator1 = Value
        End Set
    End Property
    Public Property IssueSupervisor() As Integer
        Get
            IssueSupervisor = mvarIssueSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarIssueSupervisor = Value
        End Set
    End Property
    Public Property IsIssueAuthorised() As Short
        Get
            IsIssueAuthorised = mvarIsIssueAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsIssueAuthorised = Value
        End Set
    End Property
    Public Property PaidDate() As Object
        Get
            PaidDate = mvarPaidDate
        End Get
        Set(ByVal Value As Object)
            mvarPaidDate = Value
        End Set
    End Property
    Public Property PaidOperator() As Integer
        Get
            PaidOperator = mvarPaidOperator
        End Get
        Set(ByVal Value As Integer)
            mvarPaidOperator = Value
        End Set
    End Property
    Public Property PaidSupervisor() As Integer
        Get
            PaidSupervisor = mvarPaidSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarPaidSupervisor = Value
        End Set
    End Property
    Public Property PrintOperator() As Integer
        Get
            PrintOperator = mvarPrintOperator
        End Get
        Set(ByVal Value As Integer)
            mvarPrintOperator = Value
        End Set
    End Property
    Public Property PrintSupervisor() As Integer
        Get
            PrintSupervisor = mvarPrintSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarPrintSupervisor = Value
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

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties; null numeric columns become 0 and null date
    ''' columns stay DBNull.Value. IIf evaluates both arms and returns Object, which Option Strict
    ''' Off converts implicitly to each property type. An empty rsMain makes Rows(0) throw, and the
    ''' exception is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try

            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                DepositNo = IIf(IsDBNull(.Rows(0)("DepositNo")), 0, .Rows(0)("DepositNo"))
                ChqGLAcNo = IIf(IsDBNull(.Rows(0)("ChqGLAcNo")), 0, .Rows(0)("ChqGLAcNo"))
                ChequeNo = IIf(IsDBNull(.Rows(0)("ChequeNo")), 0, .Rows(0)("ChequeNo"))
                ChequeDate = IIf(IsDBNull(.Rows(0)("ChequeDate")), System.DBNull.Value, .Rows(0)("ChequeDate"))
                ChequeAmount = IIf(IsDBNull(.Rows(0)("ChequeAmount")), 0, .Rows(0)("ChequeAmount"))
                PrintDate = IIf(IsDBNull(.Rows(0)("PrintDate")), System.DBNull.Value, .Rows(0)("PrintDate"))
                IssueOperator = IIf(IsDBNull(.Rows(0)("IssueOperator")), 0, .Rows(0)("IssueOperator"))
                IssueSupervisor = IIf(IsDBNull(.Rows(0)("IssueSupervisor")), 0, .Rows(0)("IssueSupervisor"))
                IsIssueAuthorised = IIf(IsDBNull(.Rows(0)("IsIssueAuthorised")), 0, .Rows(0)("IsIssueAuthorised"))
                PaidDate = IIf(IsDBNull(.Rows(0)("PaidDate")), System.DBNull.Value, .Rows(0)("PaidDate"))
                PaidOperator = IIf(IsDBNull(.Rows(0)("PaidOperator")), 0, .Rows(0)("PaidOperator"))
                PaidSupervisor = IIf(IsDBNull(.Rows(0)("PaidSupervisor")), 0, .Rows(0)("PaidSupervisor"))
                PrintSupervisor = IIf(IsDBNull(.Rows(0)("PrintSupervisor")), 0, .Rows(0)("PrintSupervisor"))
                PrintOperator = IIf(IsDBNull(.Rows(0)("PrintOperator")), 0, .Rows(0)("PrintOperator"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))

            End With

        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 and turns every zero numeric
    ''' into DBNull.Value, so a stored zero and a null both read back as 0 and are written back as
    ''' null. Dates are written as held, either a date or DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0)("DepositNo") = IIf(DepositNo = 0, System.DBNull.Value, DepositNo)
                .Rows(0)("ChqGLAcNo") = IIf(ChqGLAcNo = 0, System.DBNull.Value, ChqGLAcNo)
                .Rows(0)("ChequeNo") = IIf(ChequeNo = 0, System.DBNull.Value, ChequeNo)
                .Rows(0)("ChequeDate") = ChequeDate
                .Rows(0)("ChequeAmount") = IIf(ChequeAmount = 0, System.DBNull.Value, ChequeAmount)
                .Rows(0)("PrintDate") = PrintDate
                .Rows(0)("IssueOperator") = IIf(IssueOperator = 0, System.DBNull.Value, IssueOperator)
                .Rows(0)("IssueSupervisor") = IIf(IssueSupervisor = 0, System.DBNull.Value, IssueSupervisor)
                .Rows(0)("IsIssueAuthorised") = IIf(IsIssueAuthorised = 0, System.DBNull.Value, IsIssueAuthorised)
                .Rows(0)("PaidDate") = PaidDate
                .Rows(0)("PaidOperator") = IIf(PaidOperator = 0, System.DBNull.Value, PaidOperator)
                .Rows(0)("PaidSupervisor") = IIf(PaidSupervisor = 0, System.DBNull.Value, PaidSupervisor)
                .Rows(0)("Status") = IIf(Status = 0, System.DBNull.Value, Status)
                .Rows(0)("PrintOperator") = IIf(PrintOperator = 0, System.DBNull.Value, PrintOperator)
                .Rows(0)("PrintSupervisor") = IIf(PrintSupervisor = 0, System.DBNull.Value, PrintSupervisor)
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillRs", g_modName)
        End Try
    End Sub

#End Region

#Region " Methods Definitions and Function Return "

    Public Sub SaveAll()
    End Sub

    ''' <summary>
    ''' Loads the record whose Auto equals pAuto into rsMain and fills the properties; returns True
    ''' only when a row came back, otherwise the default False with the properties left as they
    ''' were. rsMain is replaced in both cases.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim d As New dForwardIntChq
        Try
            d = New dForwardIntChq
            rsMain = d.GetRecord(pAuto, "", Nothing)
            ' Rows.Count is an Integer used as a condition, so any non-zero count counts as True.
            If rsMain.Rows.Count Then
                Call FillProperties()
                GetRecord = True
            Else
                d = Nothing
            End If

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", g_modName)
        End Try
    End Function

	''' <summary>
	''' Writes the properties through the data layer and returns its result. For Insert a blank row
	''' is placed at index 0 so FillRs fills that row instead of overwriting the loaded one; for
	''' Update, row 0 must already be the record read by GetRecord. Either way rsMain must already
	''' carry the columns FillRs names.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim d As New dForwardIntChq
        Dim lRetBool As Boolean
        Try
            'DB Starts
            d = New dForwardIntChq

            ' The record is reloaded by the current Auto value only when rsMain has been cleared.
            If rsMain Is Nothing Then
                rsMain = New DataTable()
                rsMain = d.GetRecord(Auto_Renamed, "", Nothing)

            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.InsertAt(rsMain.NewRow(), 0)
            End If

            Call FillRs()

            lRetBool = d.InsertUpdateRecord(rsMain)
            d = Nothing

            InsertUpdateRecord = lRetBool
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Passes the request straight to the data layer; pFwdSinceDate is forwarded as given,
    ''' including Nothing.
    ''' </summary>
    Public Function GetListForAcNoDate(ByVal pAcNo As Double, ByVal pDepositNo As Short, Optional ByVal pFwdSinceDate As Object = Nothing) As DataTable
        Try


            Dim d As New dForwardIntChq
            d = New dForwardIntChq
            GetListForAcNoDate = d.GetListForAcNoDate(pAcNo, pDepositNo, pFwdSinceDate)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetListForAcNoDate", g_modName)
        End Try
    End Function

	''' <summary>
	''' Generates forward cheques for the fixed-deposit account types of a branch, or only for type
	''' pAcType when it is non-zero. A type is processed only when ForwardIntCheque is 1 and
	''' LastFwdIntChqDate is set and earlier than pStartDate, so a type with no last date is never
	''' processed. Returns the result of the last account-type update, False when none ran; a failed
	''' CreateCheques returns False at once, and types already done stay stamped.
	''' </summary>
	Public Function CreateFwdChq(ByVal pStartDate As Object, ByVal pEndDate As Object, Optional ByVal pBranchId As Integer = 0, Optional ByVal pAcType As Short = 0, Optional ByVal mWorkingdate As Object = Nothing) As Boolean
        Dim lBool As Boolean
        Dim lDt As New DataTable
        Try

            ' mWorkingdate is the date stamped on each processed type, so without it nothing runs.
            If mWorkingdate Is Nothing Then
                Return False
            End If
            objAcType = New bAccountType

            lDt = objAcType.GetListByBaseType(EnumClass.BaseTypeEnum.FixedDeposit, pBranchId, 0, "", False, False, "")

            For lCntr As Integer = 0 To lDt.Rows.Count - 1
                If pAcType <> 0 And pAcType <> lDt.Rows(lCntr)("Code") Then Continue For
                If objAcType.GetRecord(lDt.Rows(lCntr)("Code"), lDt.Rows(lCntr)("CurrencyCode")) Then

                    If objAcType.ForwardIntCheque = 1 Then
                        If Not IsDBNull(objAcType.LastFwdIntChqDate) Then
                            ' Example: a last run on 31 Mar with pStartDate 1 Apr proceeds; a
                            ' pStartDate of 31 Mar or earlier skips the type as already generated.
                            If CDate(objAcType.LastFwdIntChqDate) >= CDate(pStartDate) Then Continue For
                            If CreateCheques(pStartDate, pEndDate, objAcType.Code, pBranchId, objAcType.FwdIntChequeGLAC) Then
                                ' Reloads the type after generation, then sets only the last run
                                ' date before the update.
                                If objAcType.GetRecord(lDt.Rows(lCntr)("Code"), lDt.Rows(lCntr)("CurrencyCode")) Then
                                    objAcType.LastFwdIntChqDate = CDate(mWorkingdate)
                                    lBool = objAcType.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                                End If
                            Else
                                Return False
                            End If
                        End If
                    End If
                End If
            Next
            Return lBool
        Catch excp As Exception
            Throw LANVOVEXError(excp, "CreateFwdChq", g_modName)
        End Try
  End Function

	''' <summary>
	''' Builds cheque rows for every deposit of type pAcType and branch returned for the date range,
	''' then saves them all in one data-layer call and returns that call's result. Each row gets the
	''' next Auto number, the deposit keys, the period end as ChequeDate, the rounded interest, the
	''' current IssueOperator and pFwdIntChqGLACNo.
	''' </summary>
	Private Function CreateCheques(ByVal pStartDate As Object, ByVal pEndDate As Object, ByVal pAcType As Short, Optional ByVal pBranchId As Integer = 0, Optional ByVal pFwdIntChqGLACNo As Double = 0) As Boolean
        Try
            Dim dr As DataRow
            Dim mDepositmaster As dDepositmaster
            Dim mForwardIntChq As dForwardIntChq
            Dim lDt As DataTable
            Dim pWorkDate As Date
            Dim lInterestPaidDate As Object
            Dim lMaturityDate As Object
            Dim lIntamt As Decimal
            Dim lIntFrequency As Short
            Dim lIntRefNo As Short
            Dim lIntFrequency1 As Short
            Dim mDays As Short

            lDt = New DataTable
            mDepositmaster = New dDepositmaster
            lIntFrequency1 = 0
            mForwardIntChq = New dForwardIntChq
            Dim lDDLInst As New DataTable
            Dim lInstauto As Integer
            mDepositmaster = New dDepositmaster
            mForwardIntChq = New dForwardIntChq


            lDt = mDepositmaster.GetDepositsForScheme(pStartDate, pEndDate, pAcType, pBranchId)
            ' The condition where 1 = 2 matches no rows, so this returns an empty table with the
            ' ForwardIntChq columns, used to collect the new rows.
            lDDLInst = mForwardIntChq.GetRecord(1, dbHelper.GetSelectQuery("ForwardIntChq") & " where 1 = 2", Nothing)
            ' First Auto value; each added row takes the current one and then counts up by one.
            lInstauto = mForwardIntChq.GetNextAutoForFwdIntChq()
            ' Keeps the caller's end date, because pEndDate is narrowed per deposit below.
            pWorkDate = pEndDate
            For Each dRow As DataRow In lDt.Rows
                ' Deposits with no IsFwdChqIssued or no InterestFrequency get no cheques.
                If IsDBNull(dRow("IsFwdChqIssued")) Or IsDBNull(dRow("InterestFrequency")) Then
                    Continue For
                End If

                ' Restores the caller's end date after an earlier deposit cut it down to that
                ' deposit's maturity.
                If pWorkDate > pEndDate Then
                    pEndDate = pWorkDate
                End If

                ' Cheques stop at the earlier of the run end and this deposit's maturity; for
                ' example, a run end of 31 Dec with maturity on 30 Sep makes 30 Sep the last date
                ' a cheque can fall on.
                If CDate(pEndDate) <= CDate(dRow("MaturityDate")) Then
                    lMaturityDate = CDate(pEndDate)
                Else
                    lMaturityDate = CDate(dRow("MaturityDate"))
                    pEndDate = CDate(dRow("MaturityDate"))
                End If

                ' A deposit opened inside the range starts its first period at its deposit date;
                ' an older one continues from InterestPaidDate, or from DepositDate when no
                ' interest has been paid yet.
                If CDate(dRow("DepositDate")) >= CDate(pStartDate) Then
                    lInterestPaidDate = CDate(dRow("DepositDate"))

                    Select Case dRow("InterestFrequency")
                        Case vcMonthly
                            lMaturityDate = DateAdd(DateInterval.Month, 1, lInterestPaidDate)
                        Case vcQuaterly
                            lMaturityDate = DateAdd(DateInterval.Month, 3, lInterestPaidDate)
                        Case vcHalfYear
                            lMaturityDate = DateAdd(DateInterval.Month, 6, lInterestPaidDate)
                        Case vcYearly
                            lMaturityDate = DateAdd(DateInterval.Month, 12, lInterestPaidDate)
                    End Select

                Else
                    If IsDBNull(dRow("InterestPaidDate")) Then
                        lInterestPaidDate = CDate(dRow("DepositDate"))
                    Else
                        lInterestPaidDate = CDate(dRow("InterestPaidDate"))
                    End If
                End If

                ' The first cheque falls one period after the start; lIntFrequency becomes the
                ' period length in months, passed to Maturity as the month count, and lIntRefNo,
                ' passed as the day count, is 0.
                Select Case dRow("InterestFrequency")
                    Case vcMonthly
                        lMaturityDate = DateAdd(DateInterval.Month, 1, lInterestPaidDate)
                        lIntFrequency = 1
                        lIntRefNo = 0
                    Case vcQuaterly
                        lMaturityDate = DateAdd(DateInterval.Month, 3, lInterestPaidDate)
                        lIntFrequency = 3
                        lIntRefNo = 0
                    Case vcHalfYear
                        lIntFrequency = 6
                        lIntRefNo = 0
                        lMaturityDate = DateAdd(DateInterval.Month, 6, lInterestPaidDate)
                    Case vcYearly
                        lMaturityDate = DateAdd(DateInterval.Month, 12, lInterestPaidDate)
                        lIntFrequency = 12
                        lIntRefNo = 0
                End Select


                ' A start before the range is moved up to pStartDate, so interest for the first
                ' cheque is counted only from the range start, while its date stays one period
                ' after the old start: quarterly, last paid 15 Dec, range from 1 Jan gives a
                ' cheque on 15 Mar for 1 Jan to 16 Mar. Both paths enter the loop at its test, L1.
                If CDate(lInterestPaidDate) <= CDate(pStartDate) Then
                    lInterestPaidDate = CDate(pStartDate)
                    GoTo L1
                Else
                    GoTo L1
                End If

' Loop body, one pass per period while the period end is within pEndDate; a period ending before
' pStartDate is stepped over without a cheque.
L0:
                If CDate(lMaturityDate) >= CDate(pStartDate) Then
                    RaiseEvent InfoMsg("Genearting : " & objAcType.AlphaCode & CStr(dRow("Acno")) & " / " & CStr(dRow("DepositNumber")))

                    mDays = 0
                    ' Monthly deposits with InterestReference equal to vcYes pass 1 as Maturity's
                    ' IRef, which selects its special monthly formula.
                    If dRow("InterestFrequency") = vcMonthly Then
                        If dRow("InterestReference") = vcYes Then
                            mDays = 1
                            lIntFrequency = 1
                        End If
                    End If

                    ' Continue For here leaves the period loop and moves on to the next deposit.
                    If (IsDBNull(dRow("InterestRate")) Or IsDBNull(dRow("InterestIndicator")) Or IsDBNull(dRow("InterestFrequency"))) Then Continue For
                    ' Interest runs from lInterestPaidDate to the day after the period end, with
                    ' no instalment (iamt 0), so Maturity uses its lump-sum branch. Example: a
                    ' monthly non-cumulative 10,000 at 12 gives 10,000 * 12 * 1 / 1200 = 100.
                    lIntamt = Maturity(dRow("DepositAmount"), lIntFrequency, lIntRefNo, lInterestPaidDate, CDate(lMaturityDate).AddDays(1), dRow("InterestRate"), dRow("InterestIndicator"), dRow("InterestFrequency"), mDays, 0)
                    ' A zero or negative amount produces no cheque for that period.
                    If lIntamt > 0 Then
                        lIntamt = RoundOff(lIntamt, 2)
                        With lDDLInst
                            dr = lDDLInst.NewRow()
                            lDDLInst.Rows.Add(dr)

                            dr("Auto") = lInstauto
                            lInstauto = lInstauto + 1
                            dr("Acno") = dRow("Acno")
                            dr("DepositNo") = dRow("DepositNumber")
                            dr("ChequeDate") = CDate(lMaturityDate)
                            dr("ChequeAmount") = lIntamt
                            dr("IssueOperator") = IssueOperator
                            dr("CHQGLAcNo") = pFwdIntChqGLACNo
                        End With

                    End If
                End If

                ' Both dates advance one period for the next pass; for example, quarterly 15 Jan /
                ' 15 Apr becomes 15 Apr / 15 Jul.
                Select Case dRow("InterestFrequency")
                    Case vcMonthly
                        ' December rolls into January of the next year by building the date from
                        ' its day, the text Jan and the next year; other months use DateAdd.
                        If Month(lInterestPaidDate) = 12 Then
                            lInterestPaidDate = CDate(CDate(lInterestPaidDate).Day & "/Jan/" & (Year(lInterestPaidDate) + 1))
                        Else
                            lInterestPaidDate = DateAdd(DateInterval.Month, 1, lInterestPaidDate)
                        End If

                        lMaturityDate = DateAdd(DateInterval.Month, 1, lMaturityDate)
                    Case vcQuaterly
                        lInterestPaidDate = DateAdd(DateInterval.Month, 3, lInterestPaidDate)
                        lMaturityDate = DateAdd(DateInterval.Month, 3, lMaturityDate)
                    Case vcHalfYear
                        lInterestPaidDate = DateAdd(DateInterval.Month, 6, lInterestPaidDate)
                        lMaturityDate = DateAdd(DateInterval.Month, 6, lMaturityDate)
                    Case vcYearly
                        lInterestPaidDate = DateAdd(DateInterval.Month, 12, lInterestPaidDate)
                        lMaturityDate = DateAdd(DateInterval.Month, 12, lMaturityDate)
                End Select

' Loop test. Example: a quarterly deposit opened 15 Jan, a range of 1 Jan to 31 Dec and maturity
' later gives cheques on 15 Apr, 15 Jul and 15 Oct; the next end, 15 Jan, fails the test.
L1:
                If CDate(lMaturityDate) <= CDate(pEndDate) Then
                    GoTo L0
                End If
            Next dRow

            ' One save covers all deposits of the type; False goes back to CreateFwdChq, which
            ' then stops without stamping this type.
            If mForwardIntChq.InsertUpdateRecord(lDDLInst) Then
                Return True
            Else
                Return False
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "CreateCheques", g_modName)
        End Try
  End Function

	''' <summary>
	''' Returns the interest on a deposit. With an instalment iamt above 0 it builds up instalments
	''' period by period; otherwise it treats tamt as a lump sum held from ddat to mdat, using
	''' simple interest when IIc is vcNonCumDeposit and compound interest per period otherwise.
	''' PrMon and prday give the term in months and days, and Rate_Renamed is the annual rate in
	''' percent.
	''' </summary>
	Public Function Maturity(ByVal tamt As Decimal, ByVal PrMon As Short, ByVal prday As Short, ByVal ddat As Date, ByVal mdat As Date, ByVal Rate_Renamed As Decimal, ByVal IIc As Short, ByVal Freq As Short, ByVal IRef As Short, ByVal iamt As Decimal) As Double
        Dim i, Me1, Dim1 As Object
        Dim Days As Short
        Dim Me2 As Decimal
        Dim Dim2 As Double
        Dim objDecimal As Double
        Dim Mint As Integer
        Dim Rate1 As Double
        Dim Rate As Decimal

        Dim firstmaturityPeriod As Short
        Dim rsMaturity As New DataTable
        Dim ddatDummy As Date
        Dim mfactor As Short


        Try
            ddatDummy = ddat

            ' Me1 and mfactor become the period length in months: 3, 6 or 12, and for code 1 Me1
            ' keeps Freq, which is 1.
            Me1 = Freq
            mfactor = 1
            If Freq = vcQuaterly Then
                Me1 = 3
                mfactor = 3
            ElseIf Freq = vcHalfYear Then
                Me1 = 6
                mfactor = 6
            ElseIf Freq = vcYearly Then
                Me1 = 12
                mfactor = 12
            End If

            ' Instalment branch: the term is counted in 30-day months, Mint = PrMon * 30 + prday,
            ' and each period of mfactor months adds interest on the running balance plus that
            ' period's instalments.
            If iamt > 0 Then

                Mint = (PrMon * 30) + prday
                tamt = 0
                firstmaturityPeriod = (Mint \ 30)

                ' Me2 weights the period's instalments by the months each is held; for monthly it
                ' is 1 * 2 * iamt / 2 = iamt.
                Me2 = ((mfactor * (mfactor + 1)) * iamt) / 2
                For i = mfactor To firstmaturityPeriod Step mfactor

                    ' Example with iamt 100, monthly, rate 12 and PrMon 2: after month 1, Rate = 1
                    ' and tamt = 101; after month 2, Rate = 1 + 1.01 + 1 = 3.01 and tamt = 203.01.
                    Rate = Rate + ((tamt * Rate_Renamed * mfactor) / 1200) + ((Me2 * Rate_Renamed) / 1200)
                    tamt = Rate + (iamt * i)
                Next

                ' Months left after the whole periods: quarterly with PrMon 4 gives Mint 120, one
                ' full quarter of 90 days, and 30 / 30 = 1 month left; monthly with PrMon 2 leaves
                ' 0, so nothing is added.
                firstmaturityPeriod = ((Mint - (((Mint \ 30 \ mfactor) * 30) * mfactor)) / 30)
                Dim1 = (tamt * firstmaturityPeriod) + ((firstmaturityPeriod * (firstmaturityPeriod + 1)) * iamt) / 2
                If firstmaturityPeriod <> 0 Then
                    Rate = Rate + ((Dim1 * Rate_Renamed) / 1200)
                End If

            Else
                ' Counts in Me2 the whole periods from ddat that end on or before mdat and moves
                ' ddatDummy to the start of the last partial one, only when IIc is 1 or a month
                ' count is given. Example: quarterly, ddat 15 Jan, mdat 16 Apr: 15 Apr fits, so
                ' Me2 = 1 and ddatDummy = 15 Apr, while 15 Jul does not fit.
                If (IIc = 1 Or PrMon <> 0) Then
                    While (DateAdd(DateInterval.Month, Me2 * Me1 + Me1, ddat) <= mdat)
                        Me2 = Me2 + 1
                        ddatDummy = DateAdd(DateInterval.Month, Me2 * Me1, ddat)
                    End While
                End If


                ' Days left from ddatDummy to mdat, floored at 0; 1 in the example above.
                Days = DateDiff(DateInterval.Day, ddatDummy, mdat)


                If Days < 0 Then
                    Days = 0
                End If

                ' With neither a month nor a day count given, a monthly deposit takes those
                ' leftover days as its day count.
                If Freq = vcMonthly And Days <> 0 And prday = 0 And PrMon = 0 Then prday = Days
                If (IIc = vcNonCumDeposit) Then
                    ' Monthly deposits with IRef equal to vcYes use a separate derivation: a
                    ' figure built from tamt and the rate, then the first-period principal of a
                    ' 12-period payment from PPmt at rate / 1200, truncated to six decimals, then
                    ' scaled by PrMon months plus prday * 12 / 365.
                    If (Freq = vcMonthly And IRef = vcYes) Then
                        Rate1 = Rate_Renamed / 1200
                        Dim2 = Rate_Renamed
                        Rate = tamt + Dim2 * ((Dim2 * 1.036) - (Dim2 / 10)) / 3000 * tamt / 100
                        Rate = Rate * ((1 + Dim2 / 400) ^ 4) - Rate
                        Rate = Int(PPmt(Rate1, 1, 12, 0, -Rate) * 1000000) / 1000000
                        Rate = (Rate * PrMon) + ((Rate * prday * 12) / 365)
                    Else
                        ' Simple interest: months at rate / 1200 plus days at rate / 36500; for
                        ' example, 10,000 at 12 for 3 months and 0 days gives 300.
                        Rate = (tamt * Rate_Renamed * (PrMon / 1200)) + (tamt * Rate_Renamed * (prday / 36500))
                    End If
                Else
                    ' Compound: grows tamt over Me2 whole periods at Me1 / 1200 * rate each, then
                    ' adds simple interest on the grown amount for the remainder. With prday 0,
                    ' Days holds the leftover months PrMon - Me2 * Me1 over 1200, otherwise
                    ' leftover days over 36500. Example: quarterly 10,000 at 12, PrMon 3, Me2 1
                    ' gives 10,300 with 0 months left, so 300.
                    objDecimal = Me1 / 1200
                    Rate = tamt * ((1 + objDecimal * Rate_Renamed) ^ Me2)
                    If prday = 0 Then
                        Days = PrMon - (Me2 * Me1)
                        If Days < 0 Then
                            Days = 0
                        End If
                        Rate = ((Rate * Rate_Renamed * Days) / 1200) + (Rate - tamt)
                    Else
                        Rate = ((Rate * Rate_Renamed * Days) / 36500) + (Rate - tamt)
                    End If
                End If
            End If
            ' Every branch leaves interest only in Rate, never the principal.
            Maturity = CDbl(Rate)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "Maturity", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes or rejects forward-cheque transactions for a date range and branch, either in bulk or
    ''' for one account and deposit; returns True only when the data-layer call does, otherwise the
    ''' default False. pAcNo and pDepositNo are used only in the individual case.
    ''' </summary>
    Public Function PassRejectTrn(ByVal pnSpr As Integer, _
                                   ByVal pnBranchId As Integer, _
                                   ByVal pStartDt As Date, _
                                   ByVal pEndDt As Date, _
                                   ByVal pntPassReject As EnumClass.TransactionPassRejectEnum, _
                                   ByVal pPassInBulk As Boolean, _
                                   Optional ByVal pAcNo As Double = 0, _
                                   Optional ByVal pDepositNo As Integer = 0) As Boolean
        Try
            Dim d As New dForwardIntChq
            d = New dForwardIntChq
            If pPassInBulk Then
                Dim mTest As Boolean
                mTest = d.PassInBulk(pnSpr, pStartDt, pEndDt, pntPassReject, pnBranchId)
                If mTest Then
                    Return True
                End If
            Else
                If d.PassInIndividual(pnSpr, pStartDt, pEndDt, pAcNo, pDepositNo, pntPassReject, pnBranchId) Then
                    Return True
                End If
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "PassRejectTrn", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing both when the data layer returns Nothing and when it returns no rows, so
    ''' callers test for Nothing rather than for Rows.Count.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pBranchId As Integer, ByVal pSpr As Short) As DataTable
        Try
            Dim pTmpDt As New DataTable
            Dim d As New dForwardIntChq
            d = New dForwardIntChq
            pTmpDt = d.GetUnAuthorisedList(pStartDt, pEndDt, pBranchId, pSpr)
            If pTmpDt Is Nothing Then
                Return Nothing
            End If
            If pTmpDt.Rows.Count = 0 Then
                Return Nothing
            End If
            Return pTmpDt
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same Nothing-for-empty result, fetched through the data layer's GetUnAuthorisedList1 with an
    ''' Integer supervisor code.
    ''' </summary>
    Public Function GetUnAuthorisedList1(ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pBranchId As Integer, ByVal pSpr As Integer) As DataTable
        Try
            Dim pTmpDt As New DataTable
            Dim d As New dForwardIntChq
            d = New dForwardIntChq
            pTmpDt = d.GetUnAuthorisedList1(pStartDt, pEndDt, pBranchId, pSpr)
            If pTmpDt Is Nothing Then
                Return Nothing
            End If
            If pTmpDt.Rows.Count <> 0 Then
                Return pTmpDt
            End If

            Return Nothing
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Unauthorised cheques for one account and deposit over a date range, with the same
    ''' Nothing-for-empty result.
    ''' </summary>
    Public Function GetUnAuthoListForAcNoDepNo(ByVal pStartDt As Object, ByVal pEndDt As Object, ByVal pAcNo As Double, ByVal pDepositNo As Integer) As DataTable
        Try


            Dim pTmpDt As New DataTable
            Dim d As New dForwardIntChq
            d = New dForwardIntChq
            pTmpDt = d.GetUnAuthoListForAcNoDepNo(pStartDt, pEndDt, pAcNo, pDepositNo)
            If pTmpDt Is Nothing Then
                Return Nothing
            End If
            If pTmpDt.Rows.Count <> 0 Then
                Return pTmpDt
            End If

            Return Nothing
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnAuthoListForAcNoDepNo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Cheques not yet printed for an account type across branch and account-number ranges; Nothing
    ''' when none are found.
    ''' </summary>
    Public Function GetUnPrintedListForFwdChq(ByVal pAcType As Short, ByVal pFromBr As Integer, _
                                              ByVal pToBr As Integer, _
                                              ByVal pFromAcNo As Double, ByVal pToAcNo As Double) As DataTable
        Try
            Dim d As New dForwardIntChq
            Dim pTmpDt As New DataTable
            d = New dForwardIntChq
            pTmpDt = d.GetUnPrintedListForFwdChq(pAcType, pFromBr, pToBr, pFromAcNo, pToAcNo)
            If pTmpDt Is Nothing Then
                Return Nothing
            End If
            If pTmpDt.Rows.Count <> 0 Then
                Return pTmpDt
            End If

            Return Nothing

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetUnPrintedListForFwdChq", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Marks cheques as printed by operator pOpr on pPrintDate. A bulk run passes only the type,
    ''' branch and account ranges; with isPrintIndividual the deposit number, cheque date and cheque
    ''' number are passed as well to pick out a single cheque.
    ''' </summary>
    Public Function MarakAsPrintedCheque(ByVal pAcType As Short, _
                                     ByVal pFromBr As Integer, _
                                     ByVal pToBr As Integer, _
                                     ByVal pFromAcNo As Double, _
                                     ByVal pToAcNo As Double, _
                                     ByVal pOpr As Integer, _
                                     ByVal pPrintDate As Object, _
                                     Optional ByVal pDepositNo As Short = 0, _
                                     Optional ByRef pChqDate As Object = Nothing, _
                                     Optional ByVal isPrintIndividual As Boolean = False, _
                                     Optional ByVal pChequeNo As Integer = 0) As Boolean
        Try

            Dim d As New dForwardIntChq
            Dim pTmpDt As New DataTable
            d = New dForwardIntChq
            If Not isPrintIndividual Then
                Return d.MarakAsPrintedCheque(pAcType, pFromBr, pToBr, pFromAcNo, pToAcNo, pOpr, pPrintDate)
            Else
                Return d.MarakAsPrintedCheque(pAcType, pFromBr, pToBr, pFromAcNo, pToAcNo, pOpr, pPrintDate, pDepositNo, pChqDate, True, pChequeNo)
            End If

        Catch excep As Exception
            Throw LANVOVEXError(excep, "MarakAsPrintedCheque", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Adds NoOfCheques to the account type's LastFwdIntChqNo and saves the type, returning the
    ''' save result; for example, 40 plus 5 stores 45. Returns False when no type with that code and
    ''' currency is found.
    ''' </summary>
    Public Function UpdateActypeFwChq(ByVal pAcType As Short, ByVal NoOfCheques As Integer, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim dA As New bAccountType
            dA = New bAccountType
            If dA.GetRecord(pAcType, pCurrencyCode) Then
                dA.LastFwdIntChqNo = Val(CStr(dA.LastFwdIntChqNo)) + NoOfCheques
                UpdateActypeFwChq = dA.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
            Else
                Return False
            End If
            dA = Nothing
        Catch excep As Exception
            Throw LANVOVEXError(excep, "UpdateActypeFwChq", g_modName)
        End Try
    End Function
#End Region

End Class
