' Manages stop-payment instructions on a range of cheque leaves, and reversals of those
' instructions, as one record held in this object's properties. FillProperties loads row 0 of the
' shared rsMain table, which a dStopPayment call fills. FillRs writes the properties back to that
' row before the table goes to dStopPayment.InsertUpdateRecord. A caller sets the properties,
' calls IsValid, then calls InsertUpdateRecord. A supervisor later calls Pass or Reject, which
' reload the record by AutoNo, set the private blnPass or blnReject flag, and call
' InsertUpdateRecord again in Update mode. Per-leaf state is a string with one digit per leaf,
' kept on both the stop record and the cheque book record, and these methods rewrite single
' positions in it; charges are worked out in IsValid and posted by GenerateChargesEntry on
' approval.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Every load method replaces the single rsMain table, and FillRs always writes to its row 0. So
''' whichever load ran last decides which row a later save changes.
''' </summary>
Public Class bStopPayment
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch block, together with the method name, so a rethrown
    ''' error carries this module name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bStopPayment"
    Private mvarAutoNo As Integer
    Private mvarAccountNm As String

    Private mvarBranchCode As Integer
    ''' <summary>
    ''' A value of 0 means "no account": FillRs writes it as DBNull, and IsValid rejects it with a
    ''' message.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarChequeAlpha As String
    ''' <summary>
    ''' First leaf of the range. The range covers ChequeNumber to ChequeNumber + Pages - 1, so 100
    ''' with 5 pages covers leaves 100 to 104.
    ''' </summary>
    Private mvarChequeNumber As Integer
    Private mvarPages As Short
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value. FillProperties stores DBNull for a null
    ''' column, and FillRs turns an unset (Nothing) value into DBNull.
    ''' </summary>
    Private mvarInstructionDate As Object
    Private mvarStoppayDate As Object
    Private mvarStoppayTime As Object
    Private mvarAmount As Decimal
    Private mvarFavouring As String
    ''' <summary>
    ''' One character per leaf of this stop range. A new stop starts as Pages zeros, and a reversal
    ''' writes "3" at the reversed positions.
    ''' </summary>
    Private mvarPaidInd As String
    Private mvarStatus As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarReversalDate As Object
    Private mvarReversalTime As Object
    Private mvarReversalOperator As Integer
    Private mvarReversalSupervisor As Integer

    ''' <summary>
    ''' Working counter shared by IsValid and InsertUpdateRecord. Each sets it to Pages and then
    ''' reduces it by the leaves taken from each cheque book, so after they return it need not equal
    ''' Pages. IsValid reads it at entry as the leaf count for charges.
    ''' </summary>
    Private mvarNoOfPages As Short
    Private mvarStopCharges As Decimal
    Private mvarStopWaiveCharges As Decimal
    Private mvarRevCharges As Decimal
    Private mvarRevWaiveCharges As Decimal
    'Service Tax Patter Code                 
    Private mvarStopPattern As String
    Private mvarStopSubPattern As String
    Private mvarRevPattern As String
    Private mvarRevSubPattern As String
    ''' <summary>
    ''' Chooses which flow IsValid, InsertUpdateRecord, Pass and Reject follow: a new stop payment
    ''' or a reversal.
    ''' </summary>
    Private mvarStopReversal As Enums.EnumClass.StopReversalEnum
    Private mvarStoppayRemarks As String
    Private mvarReasonForReversal As String
    Public StopPatternDesc As String
    Public RevPatternDesc As String
    Public TerminalNo As Integer
    ''' <summary>
    ''' Set True only inside Pass (blnPass) or Reject (blnReject), and cleared at the start and end
    ''' of each. While either is set, IsValid skips the duplicate-stop, in-transaction and charge
    ''' checks, and InsertUpdateRecord takes its Update branches.
    ''' </summary>
    Private blnPass As Boolean = False
    Private blnReject As Boolean = False
    ''' <summary>
    ''' Holds validation messages. Most are appended with vbCrLf, but the in-transaction check
    ''' appends "|". IsValid and InsertUpdateRecord clear it at entry.
    ''' </summary>
    Public ErrorStr As String
    Public VoucherGenMsg As String
    Public ServiceTaxAmt As Decimal
    Public ServiceTaxInfo As String
    ''' <summary>
    ''' Filled by IsValid from the charge calculation as entries separated by "|", each with fields
    ''' separated by "^". A non-empty value makes InsertUpdateRecord call ApplyServiceTaxLog after
    ''' inserting a record.
    ''' </summary>
    Public ServiceTaxVouchInfo As String
    ''' <summary>
    ''' When True, an insert keeps whatever Authorised value the caller set instead of resetting it
    ''' to UnAuthorised. A reversal insert also releases the leaves in the cheque book at once.
    ''' </summary>
    Public EntryFromEBanking As Boolean

    ''' <summary>
    ''' Kept beside the entered charges and passed to AddRecToIncomeLekage when charges are posted.
    ''' FillRs writes a 0 here as DBNull.
    ''' </summary>
    Private mvarSysCalcStopCharges As Decimal
    Private mvarSysCalcRevCharges As Decimal

    Public Property IsStopReversal() As Enums.EnumClass.StopReversalEnum
        Get
            IsStopReversal = mvarStopReversal
        End Get
        Set(ByVal Value As Enums.EnumClass.StopReversalEnum)
            mvarStopReversal = Value
        End Set
    End Property
    Public Property NoOfPages() As Short
        Get
            NoOfPages = mvarNoOfPages
        End Get
        Set(ByVal Value As Short)
            mvarNoOfPages = Value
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property


    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property ChequeAlpha() As String
        Get
            ChequeAlpha = mvarChequeAlpha
        End Get
        Set(ByVal Value As String)
            mvarChequeAlpha = Value
        End Set
    End Property


    Public Property ChequeNumber() As Integer
        Get
            ChequeNumber = mvarChequeNumber
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNumber = Value
        End Set
    End Property


    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property


    Public Property InstructionDate() As Object
        Get
            InstructionDate = mvarInstructionDate
        End Get
        Set(ByVal Value As Object)
            mvarInstructionDate = Value
        End Set
    End Property


    Public Property StoppayDate() As Object
        Get
            StoppayDate = mvarStoppayDate
        End Get
        Set(ByVal Value As Object)
            mvarStoppayDate = Value
        End Set
    End Property


    Public Property StoppayTime() As Object
        Get
            StoppayTime = mvarStoppayTime
        End Get
        Set(ByVal Value As Object)
            mvarStoppayTime = Value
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


    Public Property Favouring() As String
        Get
            Favouring = mvarFavouring
        End Get
        Set(ByVal Value As String)
            mvarFavouring = Value
        End Set
    End Property

    Public Property PaidInd() As String
        Get
            PaidInd = mvarPaidInd
        End Get
        Set(ByVal Value As String)
            mvarPaidInd = Value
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
    ''' Backed by the "Operator" column in FillProperties and FillRs.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property ReversalDate() As Object
        Get
            ReversalDate = mvarReversalDate
        End Get
        Set(ByVal Value As Object)
            mvarReversalDate = Value
        End Set
    End Property


    Public Property ReversalTime() As Object
        Get
            ReversalTime = mvarReversalTime
        End Get
        Set(ByVal Value As Object)
            mvarReversalTime = Value
        End Set
    End Property

    Public Property ReversalOperator() As Integer
        Get
            ReversalOperator = mvarReversalOperator
        End Get
        Set(ByVal Value As Integer)
            mvarReversalOperator = Value
        End Set
    End Property


    Public Property ReversalSupervisor() As Integer
        Get
            ReversalSupervisor = mvarReversalSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarReversalSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter. IsValid fills it from the trimmed account name after the account lookup
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property AccountName() As String
        Get
            AccountName = mvarAccountNm
        End Get
    End Property

    Public Property StopCharges() As Decimal
        Get
            StopCharges = mvarStopCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarStopCharges = Value
        End Set
    End Property

    Public Property StopWaiveCharges() As Decimal
        Get
            StopWaiveCharges = mvarStopWaiveCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarStopWaiveCharges = Value
        End Set
    End Property


    Public Property RevCharges() As Decimal
        Get
            RevCharges = mvarRevCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarRevCharges = Value
        End Set
    End Property


    Public Property RevWaiveCharges() As Decimal
        Get
            RevWaiveCharges = mvarRevWaiveCharges
        End Get
        Set(ByVal Value As Decimal)
            mvarRevWaiveCharges = Value
        End Set
    End Property
       
    'Service Tax Code
    Public Property StopPattern() As String
        Get
            StopPattern = mvarStopPattern
        End Get
        Set(ByVal Value As String)
            mvarStopPattern = Value
        End Set
    End Property


    Public Property StopSubPattern() As String
        Get
            StopSubPattern = mvarStopSubPattern
        End Get
        Set(ByVal Value As String)
            mvarStopSubPattern = Value
        End Set
    End Property


    Public Property RevPattern() As String
        Get
            RevPattern = mvarRevPattern
        End Get
        Set(ByVal Value As String)
            mvarRevPattern = Value
        End Set
    End Property


    Public Property RevSubPattern() As String
        Get
            RevSubPattern = mvarRevSubPattern
        End Get
        Set(ByVal Value As String)
            mvarRevSubPattern = Value
        End Set
    End Property
    Public Property StoppayRemarks() As String
        Get
            StoppayRemarks = mvarStoppayRemarks
        End Get
        Set(ByVal Value As String)
            mvarStoppayRemarks = Value
        End Set
    End Property
    Public Property ReasonForReversal() As String
        Get
            ReasonForReversal = mvarReasonForReversal
        End Get
        Set(ByVal Value As String)
            mvarReasonForReversal = Value
        End Set
    End Property
    Public Property SysCalcStopCharges() As Decimal
        Get
            SysCalcStopCharges = mvarSysCalcStopCharges
        End Get
        Set(value As Decimal)
            mvarSysCalcStopCharges = value
        End Set
    End Property

    Public Property SysCalcRevCharges() As Decimal
        Get
            SysCalcRevCharges = mvarSysCalcRevCharges
        End Get
        Set(value As Decimal)
            mvarSysCalcRevCharges = value
        End Set
    End Property
    ''' <summary>
    ''' Table shared by every load and save method. FillProperties and FillRs touch only Rows(0), so
    ''' the row being saved must be row 0.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Row that FillRs is writing into.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Every load method calls this only after checking that rsMain has at least one row. Null
    ''' numeric columns become 0, null text columns become "", and the date and time columns keep
    ''' DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        'Fills up the properties of the class object from
        'the current record of the passed recordset

        Try

            AutoNo = CInt(IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto")))
            BranchCode = CInt(IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode")))
            Acno = CDbl(IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno")))
            ChequeAlpha = CStr(IIf(IsDBNull(rsMain.Rows(0)("ChequeAlpha")), "", rsMain.Rows(0)("ChequeAlpha")))
            ChequeNumber = CInt(IIf(IsDBNull(rsMain.Rows(0)("ChequeNumber")), 0, rsMain.Rows(0)("ChequeNumber")))
            Pages = CShort(IIf(IsDBNull(rsMain.Rows(0)("Pages")), 0, rsMain.Rows(0)("Pages")))
            InstructionDate = IIf(IsDBNull(rsMain.Rows(0)("InstructionDate")), System.DBNull.Value, rsMain.Rows(0)("InstructionDate"))
            StoppayDate = IIf(IsDBNull(rsMain.Rows(0)("StoppayDate")), System.DBNull.Value, rsMain.Rows(0)("StoppayDate"))
            StoppayTime = IIf(IsDBNull(rsMain.Rows(0)("StoppayTime")), System.DBNull.Value, rsMain.Rows(0)("StoppayTime"))
            Amount = CDec(IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount")))
            Favouring = CStr(IIf(IsDBNull(rsMain.Rows(0)("Favouring")), "", rsMain.Rows(0)("Favouring")))
            ' A null PaidInd becomes CStr(0), which is the one-character string "0", not an empty
            ' string.
            PaidInd = CStr(IIf(IsDBNull(rsMain.Rows(0)("PaidInd")), 0, rsMain.Rows(0)("PaidInd")))
            Status = CShort(IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status")))
            Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator")))
            Supervisor = CInt(IIf(IsDBNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor")))
            Authorised = CShort(IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised")))
            ReversalDate = IIf(IsDBNull(rsMain.Rows(0)("ReversalDate")), System.DBNull.Value, rsMain.Rows(0)("ReversalDate"))
            ReversalTime = IIf(IsDBNull(rsMain.Rows(0)("ReversalTime")), System.DBNull.Value, rsMain.Rows(0)("ReversalTime"))
            ReversalOperator = CInt(IIf(IsDBNull(rsMain.Rows(0)("ReversalOperator")), 0, rsMain.Rows(0)("ReversalOperator")))
            ReversalSupervisor = CInt(IIf(IsDBNull(rsMain.Rows(0)("ReversalSupervisor")), 0, rsMain.Rows(0)("ReversalSupervisor")))
            StopCharges = CDec(IIf(IsDBNull(rsMain.Rows(0)("StopCharges")), 0, rsMain.Rows(0)("StopCharges")))
            StopWaiveCharges = CDec(IIf(IsDBNull(rsMain.Rows(0)("StopWaiveCharges")), 0, rsMain.Rows(0)("StopWaiveCharges")))
            RevCharges = CDec(IIf(IsDBNull(rsMain.Rows(0)("RevCharges")), 0, rsMain.Rows(0)("RevCharges")))
            RevWaiveCharges = CDec(IIf(IsDBNull(rsMain.Rows(0)("RevWaiveCharges")), 0, rsMain.Rows(0)("RevWaiveCharges")))
            StopPattern = CStr(IIf(IsDBNull(rsMain.Rows(0)("StopPattern")), "", rsMain.Rows(0)("StopPattern")))
            StopSubPattern = CStr(IIf(IsDBNull(rsMain.Rows(0)("StopSubPattern")), "", rsMain.Rows(0)("StopSubPattern")))
            RevPattern = CStr(IIf(IsDBNull(rsMain.Rows(0)("RevPattern")), "", rsMain.Rows(0)("RevPattern")))
            RevSubPattern = CStr(IIf(IsDBNull(rsMain.Rows(0)("RevSubPattern")), "", rsMain.Rows(0)("RevSubPattern")))
            StoppayRemarks = CStr(IIf(IsDBNull(rsMain.Rows(0)("StoppayRemarks")), "", rsMain.Rows(0)("StoppayRemarks")))
            SysCalcStopCharges = CDec(IIf(IsDBNull(rsMain.Rows(0)("SysCalcStopCharges")), 0, rsMain.Rows(0)("SysCalcStopCharges")))
            SysCalcRevCharges = CDec(IIf(IsDBNull(rsMain.Rows(0)("SysCalcRevCharges")), 0, rsMain.Rows(0)("SysCalcRevCharges")))
            ' The property is read from the column "ReversalReason", and FillRs writes it back to
            ' the same column.
            ReasonForReversal = CStr(IIf(IsDBNull(rsMain.Rows(0)("ReversalReason")), "", rsMain.Rows(0)("ReversalReason")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties, but most zero numbers and empty strings are stored as DBNull. A
    ''' load then save therefore turns, for example, Amount 0 into NULL, while BranchCode, Status
    ''' and Authorised keep 0 and the four charge columns are written unchanged.
    ''' </summary>
    Private Sub FillRs()
        'Fills the passed recordset from the properties of the current object
        Try
            dr = rsMain.Rows(0)
            With dr
                ' Both branches of the IIf give the same value, so BranchCode is always written,
                ' including 0.
                .Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Item("ChequeAlpha") = ChequeAlpha & ""
                .Item("ChequeNumber") = IIf(ChequeNumber = 0, System.DBNull.Value, ChequeNumber)
                .Item("Pages") = IIf(Pages = 0, System.DBNull.Value, Pages)
                ' IsNothing only catches an unset Object. A DBNull loaded by FillProperties is not
                ' Nothing and is written back as it is.
                .Item("InstructionDate") = IIf(IsNothing(InstructionDate) = True, System.DBNull.Value, InstructionDate)
                ' StoppayDate and StoppayTime are written with no null handling, so they must
                ' already hold a value or DBNull.
                .Item("StoppayDate") = StoppayDate
                .Item("StoppayTime") = StoppayTime
                .Item("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                .Item("Favouring") = IIf(Favouring = "", System.DBNull.Value, Favouring)
                .Item("PaidInd") = IIf(PaidInd = "", System.DBNull.Value, PaidInd)
                .Item("Status") = IIf(Status = 0, 0, Status)
                .Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Item("Authorised") = IIf(Authorised = 0, 0, Authorised)
                .Item("ReversalDate") = IIf(IsNothing(ReversalDate) = True, System.DBNull.Value, ReversalDate)
                .Item("ReversalTime") = IIf(IsNothing(ReversalTime) = True, System.DBNull.Value, ReversalTime)
                .Item("ReversalOperator") = IIf(ReversalOperator = 0, System.DBNull.Value, ReversalOperator)
                .Item("ReversalSupervisor") = IIf(ReversalSupervisor = 0, System.DBNull.Value, ReversalSupervisor)
                .Item("StopCharges") = mvarStopCharges
                .Item("StopWaiveCharges") = mvarStopWaiveCharges
                .Item("RevCharges") = mvarRevCharges
                .Item("RevWaiveCharges") = mvarRevWaiveCharges
                .Item("StopPattern") = IIf(StopPattern = "", System.DBNull.Value, StopPattern)
                .Item("StopSubPattern") = IIf(StopSubPattern = "", System.DBNull.Value, StopSubPattern)
                .Item("RevPattern") = IIf(RevPattern = "", System.DBNull.Value, RevPattern)
                .Item("RevSubPattern") = IIf(RevSubPattern = "", System.DBNull.Value, RevSubPattern)
                .Item("StopPayRemarks") = IIf(StoppayRemarks = "", System.DBNull.Value, StoppayRemarks)
                .Item("SysCalcStopCharges") = IIf(SysCalcStopCharges = 0, System.DBNull.Value, SysCalcStopCharges)
                .Item("SysCalcRevCharges") = IIf(SysCalcRevCharges = 0, System.DBNull.Value, SysCalcRevCharges)
                .Item("ReversalReason") = IIf(ReasonForReversal = "", System.DBNull.Value, ReasonForReversal)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Returns True and refreshes the properties and pattern descriptions only when a row is found.
    ''' Otherwise it returns False, leaves the properties as they were, but still replaces rsMain.
    ''' InsertUpdateRecord calls it with zero and empty arguments just to get an rsMain table before
    ''' adding a row.
    ''' </summary>
    Public Function GetRecord(ByRef BranchCode As Integer, ByRef Acno As Double, ByRef ChequeAlpha As String, ByRef ChequeNumber As Integer, ByRef PagesID As Short) As Boolean
        Dim objDStopPayment As dStopPayment

        Try
            objDStopPayment = New dStopPayment()
            ' The ByRef parameters are passed on to the data layer and not changed here.
            rsMain = objDStopPayment.GetRecord(BranchCode, Acno, ChequeAlpha, ChequeNumber, PagesID)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                FillPatternDescr()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objDStopPayment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls dStopPayment.GetDisplayList in one of four argument forms, depending on which optional
    ''' arguments were supplied. It returns Nothing when no rows match. Setting dt01 to Nothing in
    ''' Finally does not affect the table already assigned as the return value.
    ''' </summary>
    Public Function GetDisplayList(ByRef BranchCode As Integer, ByRef Acno As Double, Optional ByRef ChequeAlpha As Object = Nothing, Optional ByRef OnlyAuthorised As Object = Nothing) As DataTable
        'Returns a recordset with the matching records
        Dim objDStopPayment As dStopPayment
        Dim dt01 As DataTable
        Dim dr As DataRow

        Dim intChequeInd As Short
        Dim intStopPages As Short
        Dim strChequeInd As String

        Try

            objDStopPayment = New dStopPayment()
            If IsNothing(ChequeAlpha) = True Then
                If IsNothing(OnlyAuthorised) = True Then
                    dt01 = objDStopPayment.GetDisplayList(BranchCode, Acno)
                Else
                    dt01 = objDStopPayment.GetDisplayList(BranchCode, Acno, , OnlyAuthorised)
                End If
            Else
                If IsNothing(OnlyAuthorised) = True Then
                    dt01 = objDStopPayment.GetDisplayList(BranchCode, Acno, ChequeAlpha)
                Else
                    dt01 = objDStopPayment.GetDisplayList(BranchCode, Acno, ChequeAlpha, OnlyAuthorised)
                End If
            End If


            If dt01.Rows.Count <> 0 Then
                ' With OnlyAuthorised supplied, each row gets an availpages value. Otherwise each
                ' row gets an authodesc text instead.
                If IsNothing(OnlyAuthorised) = False Then

                    For Each dr In dt01.Rows
                        intStopPages = 0
                        strChequeInd = dr("PaidInd")
                        ' Counts the first Pages digits of PaidInd that equal
                        ' PaidIndEnum.Reversed. If PaidInd is shorter than Pages, Mid returns ""
                        ' and Val returns 0 for the missing positions.
                        For intChequeInd = 1 To CShort(dr("Pages"))
                            If Val(Mid(strChequeInd, intChequeInd, 1)) = CInt(Enums.EnumClass.PaidIndEnum.Reversed) Then
                                intStopPages = CShort(intStopPages + 1)
                            End If
                        Next
                        ' availpages is changed only when some leaves matched. For example, Pages
                        ' 4 with two matching digits gives availpages 2; with no match the column
                        ' keeps its fetched value.
                        If intStopPages > 0 Then
                            dr("availpages") = dr("Pages") - intStopPages
                        End If
                    Next dr

                    dr = dt01.Rows(0)
                    GetDisplayList = dt01
                Else
                    For Each dr In dt01.Rows
                        ' Only the values 1 and 0 get a description; any other Authorised value
                        ' leaves authodesc as fetched.
                        If dr("Authorised") = 1 Then
                            dr("authodesc") = "Authorised"
                        ElseIf dr("Authorised") = 0 Then
                            dr("authodesc") = "Un-Authorised"
                        End If
                    Next dr

                    dr = dt01.Rows(0)
                    GetDisplayList = dt01
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDisplayList", g_modName)
        Finally
            objDStopPayment = Nothing
            dt01 = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs one of four blocks, chosen by UpdateMode and IsStopReversal: insert or approve/reject a
    ''' stop, and insert or approve/reject a reversal. The blocks are separate If statements, but
    ''' UpdateMode is fixed before them, so only one matches. The return value is the result of the
    ''' last save call made, or False from an early exit.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objDStopPayment As dStopPayment
        Dim objDChequeBook As dChequeBook
        Dim objBChequeBook As bChequeBook
        Dim rsLocChequeNos As DataTable
        Dim dr As DataRow
        Dim trnWorkingDate As Object
        Dim lgPages As Short
        Dim intCtr1 As Short
        Dim intCtr2 As Integer
        Dim stopAcno As Double
        Dim StrStr As String
        Dim pchar As String
        Dim lgPaidPages As Short
        Dim lgTotalPages As Short
        Dim lgOldChqno As Integer
        Dim lgNoOfPages As Integer
        Dim lgAuto As Integer
        Dim dtrnLastRunDate As Object

        Dim numberOfRecords As Integer

        'to store reason for reversal
        Dim strReasonForReversal As String = ""
        Try
            'for service tax implementation
            Dim lgOldReversalOperator As Integer
            Dim strOldChequeAlpha As String
            Dim lgBranchCode As Integer
            Dim lgStartChqno As Integer
            Dim dblAcno As Double
            Dim dblSysChgAmt As Decimal
            Dim sngChgAmt As Decimal

            objDStopPayment = New dStopPayment()
            objDChequeBook = New dChequeBook()
            objBChequeBook = New bChequeBook()
            ErrorStr = ""
            ' Makes sure rsMain exists before the later NewRow and Rows(0) calls use it.
            If rsMain Is Nothing Then
                GetRecord(0, 0, "", 0, 0)
            End If
            trnWorkingDate = FetchWorkingDate(BranchCode)
            ' Every path stamps records with the branch working date, so without one the method
            ' stops at once with a message.
            If IsDateNull(trnWorkingDate) = True Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1387")
                InsertUpdateRecord = False
                Exit Function
            End If

            ' A stop-payment call made outside Pass and Reject is always treated as an insert,
            ' whatever mode was passed. UpdateMode is ByRef, so the caller's variable changes too.
            If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment _
                And blnPass = False And blnReject = False Then
                UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert
            End If

            ' Saved before any reload, for the reversal-reject branch further down.
            stopAcno = Acno
            lgPages = Pages

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert _
            And IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment Then
                ' Gets the cheque books that overlap leaves ChequeNumber to ChequeNumber + Pages -
                ' 1. A range can span several books, and the loop handles them in the returned
                ' order.
                rsLocChequeNos = objDChequeBook.GetRecordOption2(BranchCode, Acno, ChequeAlpha, ChequeNumber, ChequeNumber + Pages - 1)
                lgOldChqno = ChequeNumber
                NoOfPages = Pages
                ' With no matching book, the method returns False without setting a message.
                If rsLocChequeNos.Rows.Count <= 0 Then
                    InsertUpdateRecord = False
                    Exit Function
                End If

                ' In each pass, lgOldChqno is the first leaf not yet handled and lgPages is how
                ' many leaves to take from this book.
                For Each dr In rsLocChequeNos.Rows

                    If objBChequeBook.GetRecord(BranchCode, Acno, ChequeAlpha, dr("ChequeNumber").ToString(), CShort(dr("Pages").ToString())) = True Then
                        lgTotalPages = objBChequeBook.Pages

                        ' Limits the leaves taken to what this book holds. For example, a book of
                        ' 25 leaves from 100 ends at 124; a request from 120 for 10 leaves would
                        ' end at 129, so lgPages becomes 124 - 120 + 1 = 5, and the next book
                        ' continues from 125 with the other 5.
                        If NoOfPages > lgTotalPages Then
                            lgPages = lgTotalPages
                        End If
                        If (lgOldChqno + lgPages - 1) > (objBChequeBook.ChequeNumber + objBChequeBook.Pages - 1) Then
                            lgPages = objBChequeBook.ChequeNumber + objBChequeBook.Pages - 1 - lgOldChqno
                            lgPages = CShort(lgPages + 1)
                        End If
                        StrStr = objBChequeBook.PaidInd
                        For intCtr2 = 1 To lgPages
                            pchar = "2"
                            ' Gives the 1-based position of the leaf inside the book's PaidInd.
                            ' With lgOldChqno 120, a book starting at 100 and intCtr2 1, it is 21,
                            ' which is leaf 120. lgNoOfPages ends as the last leaf handled.
                            intCtr1 = CShort((lgOldChqno + intCtr2) - CInt(objBChequeBook.ChequeNumber))
                            lgNoOfPages = (lgOldChqno + intCtr2) - 1

                            'All the cheque-leafs, for any stop-pay will be stopped, irrespective of paid or unpaid.
                            If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment Then
                                objBChequeBook.RefDate = trnWorkingDate
                                objBChequeBook.RefOperator = Operator_Renamed
                                ' The Mid statement replaces one character in place with "2",
                                ' whatever digit was there before.
                                Mid(StrStr, intCtr1, 1) = pchar
                            End If

                        Next intCtr2

                        objBChequeBook.PaidInd = StrStr
                        ' Each book is saved as soon as its leaves are marked. On a failure the
                        ' method returns False, and books saved in earlier passes stay as saved.
                        InsertUpdateRecord = objBChequeBook.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)

                        If InsertUpdateRecord = False Then
                            Exit Function

                        End If

                        ' Moves the loop on. After the 120 to 124 example, lgPaidPages is 5,
                        ' NoOfPages and lgPages become 10 - 5 = 5, and lgOldChqno becomes 125.
                        ' lgPaidPages starts at 0.
                        lgPaidPages = CShort(lgPaidPages + lgPages)
                        lgPages = CShort(Pages - lgPaidPages)
                        NoOfPages = lgPages
                        lgOldChqno = lgNoOfPages + 1
                    End If
                Next dr
                ' This is still False if GetRecord did not find any of the returned books, so no
                ' stop record is written.
                If InsertUpdateRecord = False Then
                    Exit Function

                End If

                Status = CShort(Enums.EnumClass.StopPayStatusEnum.Live)
                ' Starts the record's own leaf string as all zeros, for example "00000" for 5
                ' pages.
                PaidInd = New String("0"c, Pages)
                StoppayDate = trnWorkingDate
                StoppayTime = Now
                If EntryFromEBanking = False Then
                    Authorised = CShort(Enums.EnumClass.AuthorisedEnum.UnAuthorised)
                End If

                ' FillRs fills Rows(0), so this added row is the one filled only if rsMain had no
                ' rows before the Add.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
                FillRs()
                InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)
                ' Reloads the properties from the saved row, so values written back into it by the
                ' save reach the AutoNo passed to ApplyServiceTaxLog.
                FillProperties()

                If ServiceTaxVouchInfo <> "" Then
                    Call ApplyServiceTaxLog(Enums.EnumClass.DataUpdateEnum.Insert, mvarAcno, mvarBranchCode, trnWorkingDate, mvarAutoNo, mvarOperator, 0)
                End If
            End If
            ' Clearing objBChequeBook makes the blocks below create a fresh instance before
            ' reading a cheque book.
            rsLocChequeNos = Nothing
            objBChequeBook = Nothing
            objDChequeBook = Nothing

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update _
            And IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment Then
                If blnPass = True And blnReject = False Then
                    Authorised = CShort(Enums.EnumClass.AuthorisedEnum.Authorised)
                    FillRs()
                End If
                If blnReject = True And blnPass = False Then
                    ' AutoNo and StoppayDate are read before the row is deleted, because they
                    ' identify the service-tax log entries to remove.
                    lgAuto = AutoNo
                    dtrnLastRunDate = StoppayDate

                    If objBChequeBook Is Nothing = True Then
                        objBChequeBook = New bChequeBook()
                    End If

                    If objBChequeBook.GetRecordForTransaction((BranchCode), (Acno), (ChequeNumber), ChequeAlpha) = True Then

                        StrStr = objBChequeBook.PaidInd

                        For intCtr2 = ChequeNumber To ChequeNumber + Pages - 1
                            ' Converts a leaf number to its 1-based position in the book string.
                            ' For a book starting at 100, leaf 120 is position 21. With no length
                            ' given, Mid still replaces only one character, because "0" is one
                            ' character long.
                            intCtr1 = CShort((intCtr2 - CInt(objBChequeBook.ChequeNumber)) + 1)
                            Mid(StrStr, intCtr1) = "0"
                        Next intCtr2

                        objBChequeBook.PaidInd = StrStr
                        InsertUpdateRecord = objBChequeBook.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                    End If

                    ' Delete only marks the row; the dStopPayment.InsertUpdateRecord call below
                    ' receives the table with the row in the Deleted state.
                    rsMain.Rows(0).Delete()

                    DeleteServiceTaxInfo(mvarBranchCode, lgAuto, dtrnLastRunDate, 6)
                End If

                InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)

            End If

            ' Records a reversal request. The original stop record is loaded into this object
            ' first, which overwrites every property, so the request's own values are saved into
            ' locals beforehand.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert _
             And IsStopReversal = Enums.EnumClass.StopReversalEnum.Reversal Then

                lgOldReversalOperator = ReversalOperator
                lgPages = Pages
                lgOldChqno = ChequeNumber
                lgBranchCode = BranchCode
                dblAcno = Acno
                strOldChequeAlpha = ChequeAlpha
                sngChgAmt = RevCharges
                dblSysChgAmt = SysCalcRevCharges
                strReasonForReversal = ReasonForReversal

                ' Putting each argument in parentheses passes a copy, so the ByRef parameters of
                ' GetRecordForReversal cannot change these properties.
                If GetRecordForReversal((BranchCode), (Acno), (ChequeAlpha), (ChequeNumber), (Pages)) = True Then
                    StrStr = PaidInd
                    lgStartChqno = ChequeNumber

                    For intCtr2 = 1 To lgPages
                        ' Gives the position inside the original stop record. For a stop from 100
                        ' and a reversal of 103 for 2 leaves, positions 4 and 5 are set to "3".
                        intCtr1 = CShort((lgOldChqno - lgStartChqno) + intCtr2)
                        pchar = "3"
                        Mid(StrStr, intCtr1, 1) = pchar
                    Next intCtr2

                    PaidInd = StrStr
                    ReasonForReversal = strReasonForReversal

                    ' If no "0" is left in the string, the stop is marked Executed; otherwise it
                    ' stays Live. For example, "3300" stays Live and "3333" becomes Executed.
                    If InStr(1, StrStr, "0") = 0 Then
                        Status = CShort(Enums.EnumClass.StopPayStatusEnum.Executed)
                        FillRs()
                        InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)
                    Else
                        Status = CShort(Enums.EnumClass.StopPayStatusEnum.Live)
                        FillRs()
                        InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)
                        If InsertUpdateRecord = False Then Exit Function

                    End If
                    ' Reloads rsMain with zero arguments so the reversal can be added as a new
                    ' row. When no row is found, the properties keep the original stop's values,
                    ' so only the fields set below change; Amount, Favouring and the patterns, for
                    ' example, are copied from the stop.
                    GetRecord(0, 0, "", 0, 0)
                    dr = rsMain.NewRow()
                    rsMain.Rows.Add(dr)
                    Acno = dblAcno
                    BranchCode = lgBranchCode
                    ChequeAlpha = strOldChequeAlpha
                    ChequeNumber = lgOldChqno
                    ' The reversal row is created Executed, with every leaf "3", for example "33"
                    ' for 2 leaves. Its stop charges are set to zero so only the reversal charge
                    ' is stored.
                    Status = CShort(Enums.EnumClass.StopPayStatusEnum.Executed)
                    If EntryFromEBanking = False Then
                        Authorised = CShort(Enums.EnumClass.AuthorisedEnum.UnAuthorised)
                    End If

                    Pages = lgPages
                    PaidInd = New String("3"c, lgPages)
                    ReversalDate = trnWorkingDate
                    ReversalTime = Now()
                    ReversalOperator = lgOldReversalOperator
                    StopCharges = 0
                    StopWaiveCharges = 0
                    RevCharges = sngChgAmt
                    SysCalcRevCharges = dblSysChgAmt
                    FillRs()
                    InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)

                    If ServiceTaxVouchInfo <> "" Then
                        Call ApplyServiceTaxLog(Enums.EnumClass.DataUpdateEnum.Insert, mvarAcno, mvarBranchCode, trnWorkingDate, mvarAutoNo, mvarOperator, 0)
                    End If

                    ' E-banking entries are not approved later through Pass, so the leaves in the
                    ' cheque book are set back to "0" here straight away.
                    If EntryFromEBanking = True Then
                        objBChequeBook = New bChequeBook()
                        If objBChequeBook.GetRecordForTransaction((BranchCode), (Acno), (ChequeNumber), ChequeAlpha) = True Then

                            StrStr = objBChequeBook.PaidInd
                            For intCtr2 = ChequeNumber To ChequeNumber + Pages - 1
                                intCtr1 = CShort((intCtr2 - CInt(objBChequeBook.ChequeNumber)) + 1)
                                Mid(StrStr, intCtr1) = "0"
                            Next intCtr2
                            objBChequeBook.PaidInd = StrStr
                            InsertUpdateRecord = objBChequeBook.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                        End If
                    End If

                End If
            End If

            ' Approve or reject a reversal. Approval sets the leaves in the cheque book back to
            ' "0" and then authorises the reversal row that Pass loaded. Rejection puts "0" back
            ' at the reversed positions of the original stop record and removes the reversal
            ' request.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update _
               And IsStopReversal = Enums.EnumClass.StopReversalEnum.Reversal Then

                If blnPass = True And blnReject = False Then

                    If objBChequeBook Is Nothing Then
                        objBChequeBook = New bChequeBook()
                    End If
                    If objBChequeBook.GetRecordForTransaction((BranchCode), (Acno), (ChequeNumber), ChequeAlpha) = True Then

                        StrStr = objBChequeBook.PaidInd
                        For intCtr2 = ChequeNumber To ChequeNumber + Pages - 1
                            intCtr1 = CShort((intCtr2 - CInt(objBChequeBook.ChequeNumber)) + 1)
                            Mid(StrStr, intCtr1) = "0"
                        Next intCtr2
                        objBChequeBook.PaidInd = StrStr
                        InsertUpdateRecord = objBChequeBook.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                        ' The row saved here is the one that GetRecordByAuto loaded in Pass, which
                        ' is the reversal record.
                        Authorised = CShort(Enums.EnumClass.AuthorisedEnum.Authorised)
                        FillRs()
                        InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)
                    End If

                End If

                If blnReject = True And blnPass = False Then
                    lgPages = Pages()
                    lgOldChqno = ChequeNumber
                    ' rsMain is replaced straight from the data layer without FillProperties, so
                    ' the properties still describe the reversal while the row is edited directly.
                    rsMain = objDStopPayment.GetRecordForReversal((BranchCode), (Acno), (ChequeAlpha), (ChequeNumber), (Pages), 1)

                    If rsMain.Rows.Count > 0 Then
                        StrStr = CStr(rsMain.Rows(0)("PaidInd"))
                        ' Resets the reversed positions to "0". For a stop from 100 and a reversal
                        ' of 103 to 104, positions 4 and 5 become "0".
                        For intCtr2 = lgOldChqno To (lgOldChqno + lgPages) - 1
                            intCtr1 = CShort((intCtr2 - rsMain.Rows(0)("ChequeNumber")) + 1)
                            Mid(StrStr, intCtr1, 1) = "0"
                        Next intCtr2
                        rsMain.Rows(0)("ReversalSupervisor") = System.DBNull.Value

                        rsMain.Rows(0)("PaidInd") = StrStr
                        'To delete reversal request record
                        If objDStopPayment.DeleteReversalRecord(stopAcno, lgOldChqno, CShort(Enums.EnumClass.StopPayStatusEnum.Executed), CShort(Enums.EnumClass.AuthorisedEnum.UnAuthorised)) = True Then
                            InsertUpdateRecord = objDStopPayment.InsertUpdateRecord(rsMain)
                        End If
                    Else
                        numberOfRecords = 0
                        ' Fallback when GetRecordForReversal finds nothing: looks for an Executed,
                        ' unauthorised record on the saved account for the same first leaf, with
                        ' the "=" comparison.
                        rsMain = objDStopPayment.getRecordForAutho(stopAcno, CShort(Enums.EnumClass.StopPayStatusEnum.Executed), CShort(Enums.EnumClass.AuthorisedEnum.UnAuthorised), CInt(lgOldChqno), "=")

                        If rsMain.Rows.Count > 0 Then
                            StrStr = rsMain.Rows(0)("PaidInd").ToString()
                            ' numberOfRecords counts positions that were already "0"; every other
                            ' position is set to "0". For 3 leaves with digits 3, 0, 0, the count
                            ' is 2 and the string becomes "000".
                            For intCtr2 = lgOldChqno To lgOldChqno + lgPages - 1
                                intCtr1 = ((intCtr2 - CDbl(rsMain.Rows(0)("ChequeNumber").ToString())) + 1)
                                If Mid(StrStr, intCtr1, 1) = "0" Then
                                    numberOfRecords = numberOfRecords + 1
                                Else
                                    Mid(StrStr, intCtr1, 1) = "0"
                                End If
                            Next intCtr2

                            ' The record's Pages is replaced by that count only when it is
                            ' non-zero. The reversal fields are then cleared and Status 0 and
                            ' Authorised 1 are written.
                            If numberOfRecords <> 0 Then
                                rsMain.Rows(0)("Pages") = numberOfRecords
                            End If
                            rsMain.Rows(0)("ReversalDate") = System.DBNull.Value
                            rsMain.Rows(0)("ReversalTime") = System.DBNull.Value
                            rsMain.Rows(0)("ReversalOperator") = System.DBNull.Value
                            rsMain.Rows(0)("Status") = 0
                            rsMain.Rows(0)("Authorised") = 1
                            rsMain.Rows(0)("PaidInd") = StrStr

                            If objDStopPayment.InsertUpdateRecord(rsMain) Then
                                InsertUpdateRecord = True

                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objDStopPayment = Nothing
            objDChequeBook = Nothing
            objBChequeBook = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the account first and then every leaf in the range. Messages build up in ErrorStr;
    ''' some failures return at once and others keep checking to list more problems. As side effects
    ''' it sets the account name, NoOfPages, StopCharges and the service-tax fields.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim rsLocDS As DataTable
        Dim rsLocChequeNo As DataTable
        Dim dr As DataRow
        Dim drRev As DataRow

        Dim intCtr1 As Short
        Dim intCtr2 As Short
        Dim lgTotalPages As Short
        Dim lgPaidPages As Short
        Dim strChequeInd As String
        Dim strPaidInd As String
        Dim lgOldChqno As Integer
        Dim lgPages As Short
        Dim lgNoOfPages As Integer
        Dim lgStopLeafs As Integer
        Dim AvailableCheques As Short
        Dim objBAccounts As bAccounts

        Dim objBChequeBook As bChequeBook
        Dim objDChequeBook As dChequeBook
        Dim objDStopPayment As dStopPayment
        Dim ChgAmt As Decimal

        Dim strServTaxInfo As String
        Dim strServTaxVouchInfo As String
        Dim objBDailyTrn As bDailyTransactions

        Try
            strServTaxInfo = ""
            strServTaxVouchInfo = ""
            IsValid = True
            ErrorStr = ""

            objBAccounts = New bAccounts()
            objBChequeBook = New bChequeBook()
            objDChequeBook = New dChequeBook()
            objBDailyTrn = New bDailyTransactions()
            ' Read before NoOfPages is reset from Pages below, so the leaf count used for charges
            ' is the value the caller left in NoOfPages.
            lgStopLeafs = NoOfPages

            'Nowcheck for the account in question
            If Acno = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0222") & vbCrLf
            ElseIf Acno > 0 Then
                If objBAccounts.GetRecord(Acno) Then
                    ' Closed and dormant accounts fail. AcReserved, and any status not listed,
                    ' passes.
                    Select Case Val(CStr(objBAccounts.Status))
                        Case EnumClass.AccountStatusEnum.AccountClosed
                            IsValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0004") & vbCrLf
                        Case EnumClass.AccountStatusEnum.AcReserved
                        Case EnumClass.AccountStatusEnum.dormantAccounts
                            IsValid = False
                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1388") & vbCrLf
                    End Select

                    mvarAccountNm = Trim(objBAccounts.Name)

                    ' A non-zero Authorised flag on the account record makes the validation fail.
                    If objBAccounts.Authorised <> 0 Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0235") & vbCrLf
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1389") & vbCrLf
                    IsValid = False
                End If

            End If
            'If thus came about to be valid, the we check for the
            'range of cheques being stopped
            If IsValid = False Then
                Exit Function
            End If
            'Now check for the range of cheques existing with the passed
            'account number and the the passed cheque alpha
            lgPages = Pages
            rsLocChequeNo = objDChequeBook.GetRecordOption2(BranchCode, Acno, ChequeAlpha, ChequeNumber, (ChequeNumber + Pages - 1))
            AvailableCheques = CShort(rsLocChequeNo.Rows.Count)

            lgOldChqno = ChequeNumber
            NoOfPages = Pages
            If rsLocChequeNo.Rows.Count = 0 Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1390") & vbCrLf

            Else

                For Each dr In rsLocChequeNo.Rows
                    ' Every cancelled book is reported before the method returns, so one call
                    ' lists them all.
                    If CDbl(dr("Indicator").ToString()) = CInt(EnumClass.ChequeBookIndicatorEnum.Cancelled) Then
                        IsValid = False
                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1391"), dr("ChequeNumber")) & vbCrLf
                    End If
                Next dr
                If IsValid = False Then Exit Function 'if inds have shown one of the requested page as removed from the cbs, then no point in validating any further
                dr = rsLocChequeNo.Rows(0)
                For Each dr In rsLocChequeNo.Rows

                    ' A request longer than the whole book stops validation at once, with both a
                    ' literal text and a resource message.
                    If Pages > CDbl(dr("Pages").ToString()) Then
                        IsValid = False
                        ErrorStr = ErrorStr & "Pages Cannot Be Greater Than Cheque Book Page" & vbCrLf
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1392") & vbCrLf
                        Exit Function

                    End If
                    ' Gives the position of the requested first leaf in this book. For a book of
                    ' 25 from 100 and a request from 120, this is 21; 10 pages is more than 25 -
                    ' 21 + 1 = 5, so the request fails with Msg1393.
                    intCtr1 = CShort(ChequeNumber - CDbl(dr("ChequeNumber").ToString()) + 1)

                    If Pages > CDbl(dr("Pages").ToString()) - intCtr1 + 1 Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1393") & vbCrLf
                        Exit Function

                    ElseIf objBChequeBook.GetRecord(BranchCode, Acno, ChequeAlpha, dr("ChequeNumber").ToString(), CShort(dr("Pages").ToString())) = True Then
                        lgTotalPages = objBChequeBook.Pages
                        ' Applies the same per-book limit and position arithmetic as the marking
                        ' loop in InsertUpdateRecord, so both walk the same leaves.
                        If (NoOfPages > lgTotalPages) Then lgPages = lgTotalPages
                        If (lgOldChqno + lgPages - 1) > (objBChequeBook.ChequeNumber + objBChequeBook.Pages - 1) Then
                            lgPages = objBChequeBook.ChequeNumber + objBChequeBook.Pages - 1 - lgOldChqno
                            lgPages = CShort(lgPages + 1)
                        End If

                        strChequeInd = objBChequeBook.PaidInd

                        For intCtr2 = 1 To lgPages
                            intCtr1 = CShort((lgOldChqno + intCtr2) - CInt(objBChequeBook.ChequeNumber))
                            lgNoOfPages = (lgOldChqno + intCtr2) - 1

                            ' Sorts each leaf by its digit in the book string. A position past the
                            ' end of the string reads as 0 through Val("").
                            Select Case Val(Mid(strChequeInd, intCtr1, 1))
                                Case CInt(Enums.EnumClass.PaidIndEnum.Stoped)
                                    ' An already-stopped leaf is an error for a new stop. For a
                                    ' new reversal, the original stop must be authorised and its
                                    ' own digit for this leaf must be UnPaid. During Pass or
                                    ' Reject nothing is checked here.
                                    If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment _
                                    And blnPass = False And blnReject = False Then
                                        IsValid = False
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1394"), lgNoOfPages) & vbCrLf
                                    ElseIf IsStopReversal = Enums.EnumClass.StopReversalEnum.Reversal _
                                       And blnPass = False And blnReject = False Then
                                        objDStopPayment = New dStopPayment()
                                        rsLocDS = objDStopPayment.GetRecordForReversal((BranchCode), (Acno), (ChequeAlpha), lgNoOfPages, 1, Nothing)
                                        If rsLocDS.Rows.Count > 0 Then
                                            ' The last row returned is treated as the stop record
                                            ' that covers this leaf.
                                            drRev = rsLocDS.Rows(rsLocDS.Rows.Count - 1)
                                            If IsDBNull(drRev("Authorised").ToString()) = True Or CDbl(drRev("Authorised").ToString()) = 0 Then
                                                IsValid = False
                                                ErrorStr = ErrorStr & "Given stop-payment instruction is not yet authorised" & vbCrLf
                                                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1395") & vbCrLf
                                                Exit Function
                                            End If
                                            strPaidInd = CStr(IIf(IsDBNull(drRev("PaidInd").ToString()) = True, 0, drRev("PaidInd").ToString()))
                                            ' Gives the leaf's position inside that stop record:
                                            ' leaf number minus the record's first leaf plus 1.
                                            intCtr1 = CShort(lgNoOfPages - Val(drRev("ChequeNumber").ToString()) + 1)
                                            If (CInt(Val(Mid(strPaidInd, intCtr1, 1))) <> CInt(Enums.EnumClass.PaidIndEnum.UnPaid)) Then
                                                IsValid = False
                                                ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1396"), lgNoOfPages) & vbCrLf
                                            End If
                                        Else
                                            objDChequeBook = Nothing
                                            objBChequeBook = Nothing
                                            objDStopPayment = Nothing
                                            objBAccounts = Nothing
                                            rsLocDS = Nothing
                                            IsValid = False
                                            ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg1397") & vbCrLf
                                            Exit Function
                                        End If

                                        rsLocDS = Nothing
                                        objDStopPayment = Nothing
                                    End If

                                ' A paid leaf can be neither stopped nor reversed.
                                Case CInt(Enums.EnumClass.PaidIndEnum.Paid)
                                    IsValid = False
                                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1398"), lgNoOfPages) & vbCrLf
                                ' An unpaid leaf has nothing to reverse, so it is an error only
                                ' for reversals.
                                Case CInt(Enums.EnumClass.PaidIndEnum.UnPaid)
                                    If IsStopReversal = Enums.EnumClass.StopReversalEnum.Reversal Then
                                        IsValid = False
                                        ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1399"), lgNoOfPages) & vbCrLf
                                    End If

                                Case Else
                                    IsValid = False
                                    ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1400"), lgNoOfPages) & vbCrLf
                            End Select

                        Next intCtr2

                        lgPaidPages = CShort(lgPaidPages + lgPages)
                        lgPages = CShort(Pages - lgPaidPages)
                        NoOfPages = lgPages
                        lgOldChqno = lgNoOfPages + 1
                    End If
                Next dr

                ' For a new stop, each leaf in the range is also checked against pending
                ' transactions on the account. These messages are separated by "|".
                If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment _
               And blnPass = False And blnReject = False Then
                    lgNoOfPages = mvarChequeNumber
                    For intCtr1 = 1 To mvarPages
                        lgNoOfPages = (mvarChequeNumber + (intCtr1 - 1))
                        If objBDailyTrn Is Nothing = True Then
                            objBDailyTrn = New bDailyTransactions()
                        End If
                        If objBDailyTrn.IsChequeInTransaction(mvarAcno, lgNoOfPages) = True Then
                            IsValid = False
                            ErrorStr = ErrorStr & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1401"), lgNoOfPages) & "|"
                        End If
                    Next
                End If

                'Check for charges/service-tax
                If IsValid = True And blnPass = False And blnReject = False Then
                    If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment Then
                        getCharges(StopCharges, BranchCode, Acno, Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue, lgStopLeafs, mvarStopPattern, mvarStopSubPattern, mvarStopWaiveCharges, ChgAmt, strServTaxInfo, strServTaxVouchInfo)
                        ServiceTaxAmt = ChgAmt
                        ServiceTaxInfo = strServTaxInfo
                        ServiceTaxVouchInfo = strServTaxVouchInfo
                    End If
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
            objDChequeBook = Nothing
            objBChequeBook = Nothing
            objBAccounts = Nothing
            rsLocChequeNo = Nothing
            objBDailyTrn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads in the same way as GetRecord but through the data layer's reversal lookup. It returns
    ''' True and refreshes the properties only when a row is found.
    ''' </summary>
    Public Function GetRecordForReversal(ByRef BranchCode As Integer, ByRef Acno As Double, ByRef ChequeAlpha As String, ByRef ChequeNumber As Integer, ByRef TotalPg As Short) As Boolean
        Dim objDStopPayment As dStopPayment

        Try
            objDStopPayment = New dStopPayment()
            rsMain = objDStopPayment.GetRecordForReversal(BranchCode, Acno, ChequeAlpha, ChequeNumber, TotalPg, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()

                GetRecordForReversal = True
                FillPatternDescr()

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForReversal", g_modName)
        Finally
            objDStopPayment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the record chosen by status, authorisation flag and cheque number, using the given
    ''' comparison text. It follows the same load pattern as GetRecord.
    ''' </summary>
    Public Function getRecordForAutho(ByVal Acno As Double, ByVal iStatus As Short, ByVal iAutho As Short, ByVal CheqNo As Integer, ByVal sCompare As String) As Boolean
        Dim objDStopPayment As dStopPayment
        Try
            objDStopPayment = New dStopPayment()
            rsMain = objDStopPayment.getRecordForAutho(Acno, iStatus, iAutho, CheqNo, sCompare)
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                getRecordForAutho = True
                FillPatternDescr()

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForAutho", g_modName)
        Finally
            objDStopPayment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves the pending stop or reversal that AutoNo names. The reload overwrites the
    ''' supervisor property, so the caller's supervisor is held in a local variable and put back
    ''' before saving. An already-authorised record sets a message and returns False.
    ''' </summary>
    Public Function Pass(ByVal BranchID As Integer) As Boolean
        Dim Supervisor As Integer
        Dim sngChgAmt As Decimal
        Dim sngWaveAmt As Decimal
        Dim sngActChgAmt As Decimal


        Try
            Pass = False
            blnPass = False
            blnReject = False
            If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment Then
                Supervisor = Me.Supervisor
                If GetRecordByAuto(BranchID, AutoNo) = True Then

                    sngWaveAmt = StopWaiveCharges
                    sngChgAmt = StopCharges
                    sngActChgAmt = sngChgAmt
                    ' Resets the leaf counter so IsValid and InsertUpdateRecord start from the
                    ' full range.
                    NoOfPages = Pages
                    If mvarAuthorised = 1 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1402")
                    Else
                        ' Setting blnPass before IsValid makes it skip the new-stop checks and
                        ' makes InsertUpdateRecord take its approval branch.
                        blnPass = True
                        If IsValid() = True Then
                            ' A positive waive amount replaces the charge that is posted, while
                            ' the original charge is passed as the actual amount. For example,
                            ' charge 50 with waive 20 posts 20 and records 50 as actual.
                            If sngWaveAmt > 0 Then
                                sngChgAmt = sngWaveAmt
                            End If
                            Me.Supervisor = Supervisor
                            If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                                If sngChgAmt > 0 Then
                                    Pass = GenerateChargesEntry(Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue, Acno, BranchCode, Pages, sngChgAmt, Supervisor, TerminalNo, sngActChgAmt)
                                End If
                                ' Pass ends True whenever the update succeeded, so its value
                                ' follows the record update. The outcome of the charge posting
                                ' shows only in VoucherGenMsg.
                                Pass = True
                            End If
                        End If
                    End If
                End If
            ElseIf IsStopReversal = Enums.EnumClass.StopReversalEnum.Reversal Then
                Supervisor = Me.ReversalSupervisor
                If GetRecordByAuto(BranchID, AutoNo) = True Then
                    sngWaveAmt = RevWaiveCharges
                    sngChgAmt = RevCharges
                    sngActChgAmt = sngChgAmt
                    NoOfPages = Pages
                    If mvarAuthorised = 1 Then
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1403")
                    Else
                        blnPass = True
                        If IsValid() = True Then
                            Me.ReversalSupervisor = Supervisor
                            If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then
                                If sngWaveAmt > 0 Then
                                    sngChgAmt = sngWaveAmt
                                End If

                                If sngChgAmt > 0 Then
                                    Pass = GenerateChargesEntry(Enums.EnumCharges.ChargesEnum.chgStoppaymentReversal, Acno, BranchCode, Pages, sngChgAmt, Supervisor, TerminalNo, sngActChgAmt)
                                End If
                                Pass = True
                            End If
                        End If
                    End If
                End If
            End If
            ' Clears the flags so later direct calls to IsValid or InsertUpdateRecord follow the
            ' new-entry logic again.
            blnPass = False
            blnReject = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Rejects the record that AutoNo names. It uses the same reload-and-restore of the supervisor
    ''' as Pass, but with no validation and no check of the authorised flag.
    ''' </summary>
    Public Function Reject(ByVal BranchID As Integer) As Boolean
        Dim Supervisor As Integer

        Try
            Reject = False
            blnPass = False
            blnReject = False
            If IsStopReversal = Enums.EnumClass.StopReversalEnum.StopPayment Then
                Supervisor = Me.Supervisor
                If GetRecordByAuto(BranchID, AutoNo) = True Then
                    Me.Supervisor = Supervisor
                    blnReject = True
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then Reject = True
                End If
            ElseIf IsStopReversal = Enums.EnumClass.StopReversalEnum.Reversal Then
                Supervisor = Me.ReversalSupervisor
                If GetRecordByAuto(BranchID, AutoNo) = True Then
                    Me.ReversalSupervisor = Supervisor
                    blnReject = True
                    If InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) = True Then Reject = True
                End If
            End If

            blnPass = False
            blnReject = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Loads the record by branch and AutoNo. It returns True and refreshes the properties and
    ''' pattern descriptions only when a row is found.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal iBranchId As Integer, ByVal iAutoNo As Integer) As Boolean

        Dim objDStopPayment As dStopPayment
        Try
            objDStopPayment = New dStopPayment()
            rsMain = objDStopPayment.GetRecordByAuto(iBranchId, iAutoNo)
            GetRecordByAuto = False
            If rsMain.Rows.Count > 0 Then
                FillProperties()

                GetRecordByAuto = True
                FillPatternDescr()


            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", g_modName)
        Finally
            objDStopPayment = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Passes the leaf count twice, along with fixed zero and False arguments, to bChargeCalc.
    ''' Results reach the caller only through the ByRef arguments, because the return value is set
    ''' to Nothing (0) in Finally; IsValid ignores it.
    ''' </summary>
    Private Function getCharges(ByRef stopcharges As Decimal, ByVal lgBranchId As Integer, ByVal dblAcNo As Double, ByVal iChgID As Enums.EnumCharges.ChargesEnum, ByVal lgLeafs As Integer, ByVal pPattern As String, _
                                ByVal pSubPattern As String, ByVal pDefChg As Decimal, ByRef pServiceTaxAmt As Decimal, ByRef pServiceTaxInfo As String, ByRef pServiceTaxVchInfo As String) As Decimal
        Dim sngTotCH As Double
        Dim objBChgsCalc As bChargeCalc
        Try

            objBChgsCalc = New bChargeCalc()
            getCharges = objBChgsCalc.GetRunTimeChgForPatternSubPattern(dblAcNo, iChgID, pPattern, pSubPattern, sngTotCH, lgLeafs, lgLeafs, 0, False, False, pDefChg, pServiceTaxAmt, pServiceTaxInfo, pServiceTaxVchInfo, stopcharges, False, 0, 0D)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCharges", g_modName)
        Finally
            objBChgsCalc = Nothing
            sngTotCH = Nothing
            getCharges = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Posts a stop or reversal charge. If no income account is found (not above 0), nothing is
    ''' posted and True is returned. If the balance is short, a pending-charge row is queued
    ''' instead. Otherwise a debit on the customer account and a credit on the income account are
    ''' written, along with an income-leakage record.
    ''' </summary>
    Private Function GenerateChargesEntry(ByVal iChgType As Enums.EnumCharges.ChargesEnum, ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal lgLeafs As Integer, ByVal crChgAmt As Decimal, _
                                          ByVal lgOpr As Integer, ByVal lgTerminalNo As Integer, ByVal crActualAmt As Decimal) As Boolean
        Dim ChgIncomeAcno As Double
        Dim strOutAcMsg As String

        Dim lgDrNewTranNo As Integer
        Dim objBRecPayCharges As bPendingCharges
        Dim objBChgsCalc As bChargeCalc
        Dim objBDailyTrn As bDailyTransactions
        Try
            Dim trnWorkingDate As Object
            Dim tmpbool As Boolean

            strOutAcMsg = ""
            GenerateChargesEntry = True
            objBChgsCalc = New bChargeCalc()
            ChgIncomeAcno = objBChgsCalc.GetPlAcNoForChg(iChgType, dblAcNo, 0)
            trnWorkingDate = FetchWorkingDate(lgBranchId)
            'If transaction take from 1020
            If ChgIncomeAcno > 0 Then
                ' IsBalanceShort also fills strOutAcMsg, which is used as the start of the
                ' pending-charge message.
                If IsBalanceShort(dblAcNo, strOutAcMsg, crChgAmt) = True Then
                    '''''''''''Start of Inserting row in PendingCharges'''''''''''
                    objBRecPayCharges = New bPendingCharges()
                    With objBRecPayCharges
                        .Acno = dblAcNo
                        .BranchCode = lgBranchId
                        .PLAcNo = ChgIncomeAcno
                        .Amount = crChgAmt
                        .ChargesNo = iChgType
                        .ChargesDate = FetchWorkingDate(lgBranchId)
                        .EntryNode = lgTerminalNo
                        .PendingAmount = crChgAmt
                        .OperatorID = lgOpr
                        .Supervisor = lgOpr
                        .TrnType = CInt(EnumClass.Modules.ChequeBook)
                        ' The result of the pending-charge insert is not checked; the method still
                        ' returns True.
                        tmpbool = .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    End With

                    If iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue Then
                        VoucherGenMsg = strOutAcMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1404"), crChgAmt)
                    ElseIf iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentReversal Then
                        VoucherGenMsg = strOutAcMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1405"), crChgAmt)

                    End If
                    Exit Function
                End If
                '''''''''''End of Inserting row in PendingCharges'''''''''''''''
                objBDailyTrn = New bDailyTransactions()

                With objBDailyTrn
                    .AcNo = dblAcNo
                    .CrDr = EnumClass.TransactionNatureEnum.Debit
                    .Amount = crChgAmt

                    .TrnType = CInt(EnumClass.Modules.ChequeBook)
                    .BranchCode = lgBranchId
                    .OperatorID = lgOpr
                    .Supervisor = lgOpr
                    .Authorised = 1
                    .SystemGenerated = 1
                    .ChequeDate = trnWorkingDate
                    .EntryNode = lgTerminalNo
                    .AuthorisationNode = lgTerminalNo
                    .AuthorisationTime = Now
                    .ActualCharge = crActualAmt
                    If iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue Then
                        .Particulars = "Stop-Pay Charges"
                        .VoucherType = EnumClass.VoucherTypesEnum.StopPaymentCharges
                    ElseIf iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentReversal Then
                        .Particulars = "Reversal Charges"
                        .VoucherType = EnumClass.VoucherTypesEnum.ReversalCharges
                    End If
                    .VoucherTakenFrom = EnumClass.ModuleTypesEnum.StopPaymentChargesNReversalCharges
                    .TrnProcessType = EnumClass.TransProcessEnum.ProcessByAutoRun
                    tmpbool = .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    ' This debit message is replaced by the credit message set at the end of the
                    ' block.
                    VoucherGenMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1406"), dblAcNo, .TrnAuto) & (vbCrLf)
                    ' The debit's transaction number is kept so the credit leg's particulars can
                    ' refer to it.
                    lgDrNewTranNo = .TrnAuto

                    ' TrnAuto is cleared before the same object is reused to write the credit leg.
                    .TrnAuto = 0
                    .AcNo = ChgIncomeAcno
                    .CrDr = EnumClass.TransactionNatureEnum.Credit
                    .AuthorisationTime = Now
                    If iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue Then
                        .Particulars = "Stop-Pay Charges,Against Acno:" & dblAcNo & ",Against Trans#:" & lgDrNewTranNo
                    ElseIf iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentReversal Then
                        .Particulars = "Reversal Charges,Against Acno:" & dblAcNo & ",Against Trans#:" & lgDrNewTranNo
                    End If
                    .TrnProcessType = EnumClass.TransProcessEnum.ProcessByAutoRun
                    tmpbool = .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                    'insert sno in income lekage.

                    If iChgType = Enums.EnumCharges.ChargesEnum.chgStoppaymentIssue Then
                        ' Sends the stop or reversal pattern set, with the matching system and
                        ' entered charges, plus the Amount property.
                        AddRecToIncomeLekage(Enums.EnumClass.IncomeLekageModuleEnum.ChequeBookModule, .BranchCode, .TrnDate, .TrnAuto, dblAcNo, ChgIncomeAcno, .CrDr, .Particulars, iChgType, StopPattern, StopSubPattern, SysCalcStopCharges, StopCharges, Amount, 0)
                    Else
                        AddRecToIncomeLekage(Enums.EnumClass.IncomeLekageModuleEnum.ChequeBookModule, .BranchCode, .TrnDate, .TrnAuto, dblAcNo, ChgIncomeAcno, .CrDr, .Particulars, iChgType, RevPattern, RevSubPattern, SysCalcRevCharges, RevCharges, Amount, 0)
                    End If
                    VoucherGenMsg = String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1407"), dblAcNo, .TrnAuto) & (vbCrLf)
                End With
            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateChargesEntry", g_modName)
        Finally
            objBRecPayCharges = Nothing
            objBChgsCalc = Nothing
            objBDailyTrn = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns the sub-pattern description, or CStr(False), which is the text "False", when no
    ''' sub-pattern is found.
    ''' </summary>
    Private Function GetPatternName(ByVal pPatternNo As String, ByVal pSubPatternNo As String) As String
        Dim objChargesSubPattern As bChargesSubPattern
        Try
            objChargesSubPattern = New bChargesSubPattern
            If objChargesSubPattern.GetRecord(pPatternNo, pSubPatternNo) = True Then
                GetPatternName = objChargesSubPattern.Description
            Else
                GetPatternName = CStr(False)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPatternName", g_modName)
        Finally
            objChargesSubPattern = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A description is refreshed only when both the pattern and the sub-pattern are non-empty.
    ''' Otherwise the public description keeps whatever value it had before.
    ''' </summary>
    Private Sub FillPatternDescr()

        If (StopPattern <> "" And StopSubPattern <> "") Then
            StopPatternDesc = GetPatternName(StopPattern, StopSubPattern)
        End If
        If (RevPattern <> "" And RevSubPattern <> "") Then
            RevPatternDesc = GetPatternName(RevPattern, RevSubPattern)
        End If
    End Sub

    ''' <summary>
    ''' Passes the data layer's table on unchanged, or returns Nothing when it has no rows. Setting
    ''' rsTrnLevel to Nothing in Finally does not affect the reference already returned.
    ''' </summary>
    Public Function GetStopListToValidateInTrns(ByVal pBranchId As Integer, ByVal pAcNo As Double, ByVal pChequeNumber As Integer, ByVal pChequeAlpha As String) As DataTable
        Dim objDStopPayment As dStopPayment
        Dim rsTrnLevel As DataTable
        Try
            objDStopPayment = New dStopPayment()
            rsTrnLevel = objDStopPayment.GetStopListToValidateInTrns(pBranchId, pAcNo, pChequeNumber, pChequeAlpha)
            If rsTrnLevel.Rows.Count > 0 Then
                GetStopListToValidateInTrns = rsTrnLevel
            Else
                GetStopListToValidateInTrns = Nothing
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStopListToValidateInTrns", g_modName)
        Finally
            objDStopPayment = Nothing
            rsTrnLevel = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when ClearBalance + FlexiBalance + DrawingPower - charge - FreezingAmount is
    ''' below zero. For example, 100 + 0 + 0 - 50 - 80 = -30 is short and the message includes -30.
    ''' An account that is not found returns False.
    ''' </summary>
    Private Function IsBalanceShort(ByVal pAcNo As Object, ByRef sOutAcMsg As Object, ByVal pChgAmt As Object) As Boolean
        Dim sngShortBal As Decimal
        Dim objBAccounts As bAccounts
        Dim objBAccountMaster As bAccountMaster
        Try
            objBAccounts = New bAccounts()
            If objBAccounts.GetRecord(CDbl(pAcNo)) Then
                With objBAccounts
                    objBAccountMaster = .AccountMaster
                    ' For a reserved account, a message is placed in front of any shortfall text;
                    ' the balance check still runs.
                    If .Status = EnumClass.AccountStatusEnum.AcReserved Then
                        sOutAcMsg = GetBusinessMessage(BusinessResource.CommonResource, "Msg0261") & "|"
                    End If

                    sngShortBal = CDec(objBAccountMaster.ClearBalance + objBAccountMaster.FlexiBalance + objBAccountMaster.DrawingPower - pChgAmt - objBAccountMaster.FreezingAmount)
                    If sngShortBal < 0 Then
                        IsBalanceShort = True
                        sOutAcMsg = sOutAcMsg & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0262"), sngShortBal) & "|"
                    End If
                End With
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsBalanceShort", g_modName)
        Finally
            objBAccounts = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Writes one service-tax log row for each "|"-separated entry in ServiceTaxVouchInfo. The same
    ''' bSTaxApplyLog object is reused for every row, with all fields set again each time.
    ''' </summary>
    Private Function ApplyServiceTaxLog(ByVal pUpdateMode As Enums.EnumClass.DataUpdateEnum, ByVal pAcNo As Double, ByVal pBranchId As Integer, ByVal pRefDate As Object, ByVal pRefNo As Integer, ByVal pUserId As Integer, ByVal pTerminalId As Integer) As Boolean
        'Supposed to write a row in sno : Service-Tax-Apply-Log
        Dim dSTaxApplyLog As dSTaxApplyLog
        Dim bSTaxApplyLog As bSTaxApplyLog
        Dim lgCtr As Short
        Dim arrSTaxVchInfo As Object
        Dim arrSTaxVchInfoDtls As Object
        Try

            bSTaxApplyLog = New bSTaxApplyLog()
            'Splitting the string "ServiceTaxVouchInfo" by "|" splitter
            'the splitted string will have information about service-tax patterns that have been applied
            arrSTaxVchInfo = Split(ServiceTaxVouchInfo, "|")
            ' Stops at UBound - 1, so the last segment is skipped; the text is expected to end
            ' with "|". For example, "a^b^c^d^e^f|" splits into 2 parts and only part 0 is logged.
            For lgCtr = 0 To (UBound(arrSTaxVchInfo) - 1)
                arrSTaxVchInfoDtls = Split(arrSTaxVchInfo(lgCtr), "^")
                With bSTaxApplyLog
                    .BranchCode = pBranchId
                    .RefDate = pRefDate
                    .RefNo = pRefNo
                    ' Field 3 fills both Amount and Charges. Fields 0, 1, 2, 4 and 5 give the
                    ' charge type, pattern, tax code, ledger code and income account.
                    .Amount = CDec(Val(arrSTaxVchInfoDtls(3)))
                    .ChargesType = CShort(Val(arrSTaxVchInfoDtls(0)))
                    .PatternNo = CStr(Val(arrSTaxVchInfoDtls(1)))
                    .TaxCode = CShort(Val(arrSTaxVchInfoDtls(2)))
                    .Charges = CDec(arrSTaxVchInfoDtls(3))
                    .LedgerCode = Val(arrSTaxVchInfoDtls(4))
                    .PLAcNo = Val(arrSTaxVchInfoDtls(5))
                    .PartyAcno = pAcNo
                    .TerminalID = CShort(pTerminalId)
                    .OprRunDate = Now
                    .OprUserId = pUserId
                    .InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Insert)
                End With
            Next

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApplyServiceTaxLog", g_modName)
        Finally
            bSTaxApplyLog = Nothing
            dSTaxApplyLog = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Removes the log rows that match the branch, reference number, reference date and tax code,
    ''' and returns the data layer's result.
    ''' </summary>
    Private Function DeleteServiceTaxInfo(ByVal pBranchId As Integer, ByVal pRefNo As Integer, ByVal pRefDate As Object, ByVal pTaxCode As Short) As Boolean
        Dim dSTaxApplyLog As dSTaxApplyLog

        Try
            dSTaxApplyLog = New dSTaxApplyLog()
            DeleteServiceTaxInfo = dSTaxApplyLog.DeleteRecordsByRefNo_Date_TaxCode(pBranchId, pRefNo, pRefDate, CShort(pTaxCode))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteServiceTaxInfo", g_modName)
        Finally
            dSTaxApplyLog = Nothing
        End Try
    End Function
End Class
