' Keeps one OthPayGLPLMaster row, keyed by a GL/PL account number, together with its tax and
' service-tax pattern numbers, credit account and authorisation fields. GetRecord loads the row
' into the private table rsMain and copies it into the properties through FillProperties. Callers
' then edit the properties, check them with IsValid and save with InsertUpdateRecord, which writes
' them back through FillRs. On an update, RecordChanges first compares rsMain's loaded values with
' the properties and logs each difference under one batch ID. PassReject reloads a record, stamps
' supervisor fields and a status, and saves it; GetTDSAmount applies the record's tax pattern rate
' to an amount.
Option Strict Off
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSEnum
Imports Solroza.Banking.CBS.CBSData
Public Class bOthPayGLPLMaster
    Inherits BusinessCommon


    '** MODULE LEVEL VARIABLES
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOthPayGLPLMaster"

    '** DEFAULT PROPERTY VARIABLES
    Private mvarGlPlAcNo As Double
    Private mvarIsTaxApplicable As Short
    Private mvarTaxPatternNo As String
    Private mvarIsSTaxApplicable As Short
    Private mvarSTaxPatternNo As String
    Private mvarClause As String
    Private mvarCertificateNo As String
    Private mvarReturnFormNo As String
    Private mvarAcNoForCredit As Double
    Private mvarOperator As Integer
    Private mvarEntryNode As Integer
    Private mvarIsAuthorised As Short
    Private mvarSupervisor As Integer
    Private mvarAuthoriseNode As Integer
    ''' <summary>
    ''' Status values written here are 0 for a fresh insert, 1 when PassReject passes and 9 when it
    ''' rejects. A stored row with status 9 may be inserted over again; InsertUpdateRecord and
    ''' IsValid both allow this.
    ''' </summary>
    Private mvarStatus As Integer
    ''' <summary>
    ''' Not a table column: FillProperties and FillRs never touch it. GetRecord sets it from the tax
    ''' pattern valid on the working date, or to 0 when none is valid.
    ''' </summary>
    Private mvarTDSRate As Single
    Private mvarEntryDate As Object
    ''' <summary>
    ''' Messages are appended with a trailing "|", so several can build up in one string.
    ''' InsertUpdateRecord clears it at the start. Inside IsValid, the unqualified name refers to
    ''' that method's parameter and this field must be written as Me.ErrorStr.
    ''' </summary>
    Public ErrorStr As String

    Public Property TDSRate() As Single
        Get
            TDSRate = mvarTDSRate
        End Get
        Set(ByVal Value As Single)
            mvarTDSRate = Value
        End Set
    End Property

    Public Property GlPlAcNo() As Double
        Get
            GlPlAcNo = mvarGlPlAcNo
        End Get
        Set(ByVal Value As Double)
            mvarGlPlAcNo = Value
        End Set
    End Property

    Public Property IsTaxApplicable() As Short
        Get
            IsTaxApplicable = mvarIsTaxApplicable
        End Get
        Set(ByVal Value As Short)
            mvarIsTaxApplicable = Value
        End Set
    End Property

    Public Property TaxPatternNo() As String
        Get
            TaxPatternNo = mvarTaxPatternNo
        End Get
        Set(ByVal Value As String)
            mvarTaxPatternNo = Value
        End Set
    End Property

    Public Property IsSTaxApplicable() As Short
        Get
            IsSTaxApplicable = mvarIsSTaxApplicable
        End Get
        Set(ByVal Value As Short)
            mvarIsSTaxApplicable = Value
        End Set
    End Property

    Public Property STaxPatternNo() As String
        Get
            STaxPatternNo = mvarSTaxPatternNo
        End Get
        Set(ByVal Value As String)
            mvarSTaxPatternNo = Value
        End Set
    End Property

    Public Property Clause() As String
        Get
            Clause = mvarClause
        End Get
        Set(ByVal Value As String)
            mvarClause = Value
        End Set
    End Property

    Public Property CertificateNo() As String
        Get
            CertificateNo = mvarCertificateNo
        End Get
        Set(ByVal Value As String)
            mvarCertificateNo = Value
        End Set
    End Property

    Public Property ReturnFormNo() As String
        Get
            ReturnFormNo = mvarReturnFormNo
        End Get
        Set(ByVal Value As String)
            mvarReturnFormNo = Value
        End Set
    End Property

    Public Property AcNoForCredit() As Double
        Get
            AcNoForCredit = mvarAcNoForCredit
        End Get
        Set(ByVal Value As Double)
            mvarAcNoForCredit = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs the "Operator" column in FillProperties, FillRs and RecordChanges.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property IsAuthorised() As Short
        Get
            IsAuthorised = mvarIsAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarIsAuthorised = Value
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

    Public Property AuthoriseNode() As Integer
        Get
            AuthoriseNode = mvarAuthoriseNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoriseNode = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property


    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must already hold at least one row.
    ''' Each DBNull becomes 0 for numbers or "" for strings. This mirrors FillRs, which stores 0 and
    ''' "" as DBNull, so the two forms round-trip as one value. TDSRate and EntryDate are left
    ''' untouched.
    ''' </summary>
    Private Sub FillProperties()
        Try
            GlPlAcNo = CDbl(IIf(IsDBNull(rsMain.Rows(0)("GlPlAcNo")) = True, 0, rsMain.Rows(0)("GlPlAcNo")))
            IsTaxApplicable = CShort(IIf(IsDBNull(rsMain.Rows(0)("IsTaxApplicable")) = True, 0, rsMain.Rows(0)("IsTaxApplicable")))
            TaxPatternNo = CStr(IIf(IsDBNull(rsMain.Rows(0)("TaxPatternNo")) = True, "", rsMain.Rows(0)("TaxPatternNo")))
            IsSTaxApplicable = CShort(IIf(IsDBNull(rsMain.Rows(0)("IsSTaxApplicable")) = True, 0, rsMain.Rows(0)("IsSTaxApplicable")))
            STaxPatternNo = CStr(IIf(IsDBNull(rsMain.Rows(0)("STaxPatternNo")) = True, "", rsMain.Rows(0)("STaxPatternNo")))
            Clause = CStr(IIf(IsDBNull(rsMain.Rows(0)("Clause")) = True, "", rsMain.Rows(0)("Clause")))
            CertificateNo = CStr(IIf(IsDBNull(rsMain.Rows(0)("CertificateNo")) = True, "", rsMain.Rows(0)("CertificateNo")))
            ReturnFormNo = CStr(IIf(IsDBNull(rsMain.Rows(0)("ReturnFormNo")) = True, "", rsMain.Rows(0)("ReturnFormNo")))
            AcNoForCredit = CDbl(IIf(IsDBNull(rsMain.Rows(0)("AcNoForCredit")) = True, 0, rsMain.Rows(0)("AcNoForCredit")))
            Operator_Renamed = CInt(IIf(IsDBNull(rsMain.Rows(0)("Operator")) = True, 0, rsMain.Rows(0)("Operator")))
            EntryNode = CInt(IIf(IsDBNull(rsMain.Rows(0)("EntryNode")) = True, 0, rsMain.Rows(0)("EntryNode")))
            IsAuthorised = CShort(IIf(IsDBNull(rsMain.Rows(0)("IsAuthorised")) = True, 0, rsMain.Rows(0)("IsAuthorised")))
            Supervisor = CInt(IIf(IsDBNull(rsMain.Rows(0)("Supervisor")) = True, 0, rsMain.Rows(0)("Supervisor")))
            AuthoriseNode = CInt(IIf(IsDBNull(rsMain.Rows(0)("AuthoriseNode")) = True, 0, rsMain.Rows(0)("AuthoriseNode")))
            Status = CInt(IIf(IsDBNull(rsMain.Rows(0)("Status")) = True, 0, rsMain.Rows(0)("Status")))
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain through the shared field dr, ready for the data
    ''' layer to save. Zero numbers and empty strings are stored as DBNull. For example,
    ''' AcNoForCredit = 0 is saved as NULL and comes back as 0 through FillProperties. The result is
    ''' that a real value of 0 cannot be told apart from a missing one.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr("GlPlAcNo") = IIf(GlPlAcNo = 0, System.DBNull.Value, GlPlAcNo)
            dr("IsTaxApplicable") = IIf(IsTaxApplicable = 0, System.DBNull.Value, IsTaxApplicable)
            dr("TaxPatternNo") = IIf(TaxPatternNo = "", System.DBNull.Value, TaxPatternNo)
            dr("IsSTaxApplicable") = IIf(IsSTaxApplicable = 0, System.DBNull.Value, IsSTaxApplicable)
            dr("STaxPatternNo") = IIf(STaxPatternNo = "", System.DBNull.Value, STaxPatternNo)
            dr("Clause") = IIf(Clause = "", System.DBNull.Value, Clause)
            dr("CertificateNo") = IIf(CertificateNo = "", System.DBNull.Value, CertificateNo)
            dr("ReturnFormNo") = IIf(ReturnFormNo = "", System.DBNull.Value, ReturnFormNo)
            dr("AcNoForCredit") = IIf(AcNoForCredit = 0, System.DBNull.Value, AcNoForCredit)
            dr("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
            dr("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
            dr("IsAuthorised") = IIf(IsAuthorised = 0, System.DBNull.Value, IsAuthorised)
            dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
            dr("AuthoriseNode") = IIf(AuthoriseNode = 0, System.DBNull.Value, AuthoriseNode)
            dr("Status") = IIf(Status = 0, System.DBNull.Value, Status)
        Catch exc As Exception
            Throw LANVOVEXError(exc, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub SaveAll()
        Try


        Catch exc As Exception
            Throw LANVOVEXError(exc, "SaveAll", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the stored row for pGLPLAcNo. With no row, it returns False and leaves
    ''' the properties as they were. With a row, it fills the properties and returns True.
    ''' </summary>
    Public Function GetRecord(ByVal pGLPLAcNo As Double) As Boolean
        Dim cDataAccess As dOthPayGLPLMaster
        Dim oPattern As bOthPayTaxPattern

        Try
            oPattern = New bOthPayTaxPattern
            cDataAccess = New Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster
            rsMain = cDataAccess.GetRecord(pGLPLAcNo, Nothing)
            If rsMain.Rows.Count = 0 Then

            Else
                FillProperties()
                GetRecord = True
                ' Looks up the rate of the record's tax pattern valid on FetchWorkingDate(0). This
                ' sets only the in-memory TDSRate, not any stored column.
                If oPattern.GetValidRecForPatNoDate(TaxPatternNo, FetchWorkingDate(0)) Then
                    mvarTDSRate = oPattern.Rate_Renamed
                Else
                    mvarTDSRate = 0
                End If
            End If

        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetRecord", g_modName)
        Finally
            cDataAccess = Nothing
            oPattern = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's table straight through. Clearing dt in Finally does not affect the
    ''' caller, because the function result already refers to the table.
    ''' </summary>
    Public Function GetListForReport() As System.Data.DataTable
        Dim cDataAccess As dOthPayGLPLMaster
        Dim dt As DataTable

        Try
            cDataAccess = New Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster
            dt = cDataAccess.GetListForReport()
            GetListForReport = dt
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListForReport", g_modName)
        Finally
            cDataAccess = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through pattern as GetListForReport, over the data layer's account list.
    ''' </summary>
    Public Function GetListOfAc() As System.Data.DataTable
        Dim cDataAccess As dOthPayGLPLMaster
        Dim dt As DataTable

        Try
            cDataAccess = New Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster
            dt = cDataAccess.GetListOfAc()
            GetListOfAc = dt
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListOfAc", g_modName)
        Finally
            cDataAccess = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. In Insert mode it first refuses a GlPlAcNo whose stored row
    ''' has any status but 9, returning False with Msg1235 in ErrorStr. In Update mode it logs the
    ''' field changes before overwriting rsMain. UpdateMode is ByRef but is only read.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim cDataAccess As dOthPayGLPLMaster

        Try
            Dim dt As DataTable

            cDataAccess = New Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster
            ErrorStr = ""
            dt = rsMain
            If (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
                'Check the validity of GlPlAcNo primary key
                dt = cDataAccess.GetRecord(GlPlAcNo, Nothing)
                If dt Is Nothing Then
                ElseIf dt.Rows.Count > 0 Then
                    If dt.Rows(0)("Status") = 9 Then
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1235") & "|"
                        Return False
                    End If
                End If
                ' Reloads rsMain for the key. When no row exists this leaves an empty table, and
                ' the row added next becomes row 0, the row FillRs writes.
                GetRecord(GlPlAcNo)
                If Trim(ErrorStr) = "" Then
                    dr = rsMain.NewRow()
                    rsMain.Rows.Add(dr)

                Else
                    IsAuthorised = 0
                    Supervisor = 0
                    AuthoriseNode = 0
                End If
                ' New records always start at status 0 and wait for PassReject.
                Status = 0
            End If

            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                ' Must run before FillRs: RecordChanges compares rsMain's still-unchanged values
                ' against the properties, and after FillRs the two would match and nothing would
                ' be logged.
                RecordChanges()
            End If
            FillRs()
            InsertUpdateRecord = cDataAccess.InsertUpdateRecord(rsMain)
            ' Refreshes the properties from row 0 of rsMain, so any 0/"" values written as DBNull
            ' read back the same.
            FillProperties()
            'Insert Ends
            'Make Entry in the ChangeHistory Table
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then
                    ' A branch code of 0 is replaced by 9999 for the history entry. RecordChanges
                    ' applies the same default.
                    CorrectedBranchCode = 9999
                End If
                ' An insert is logged as one "New GlPlAcNo" entry rather than field by field.
                ADDChangeHistory(CorrectedBranchCode, "OthPayGLPLMaster", "GlPlAcNo", CStr(GlPlAcNo), "New GlPlAcNo " & CStr(GlPlAcNo), GlPlAcNo, 0, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), GlPlAcNo, 0, Nothing, Nothing, 0)
            End If
            cDataAccess = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "InsertUpdateRecord", g_modName)
        Finally
            cDataAccess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Authorises the record for pGLPLAcNo as supervisor pnSpr from node pNodeId. Pass sets Status
    ''' 1 and Reject sets Status 9; either one saves through InsertUpdateRecord in Update mode, so
    ''' the changed fields go into the change history. It returns False when the record does not
    ''' exist, when the enum has any other value (nothing is saved then), or when the save reports
    ''' failure.
    ''' </summary>
    Public Function PassReject(ByVal pnSpr As Integer, _
                ByVal pGLPLAcNo As Double, _
                ByVal pNodeId As Short, _
                ByVal pntPassReject As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum) As Boolean

        Dim lServerDate As Object
        Dim bSucceed As Boolean

        Try
            lServerDate = gWorkingDateOfHO
            bSucceed = False

            If GetRecord(pGLPLAcNo) Then
                ' IsAuthorised is set to 1 for a reject as well as a pass; only Status tells them
                ' apart.
                IsAuthorised = 1                'Authorise
                Supervisor = pnSpr              'Set Supervisor
                AuthoriseNode = pNodeId         'Node

                If pntPassReject = EnumClass.TransactionPassRejectEnum.Pass Then
                    Status = 1
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then bSucceed = True

                ElseIf pntPassReject = EnumClass.TransactionPassRejectEnum.Reject Then
                    Status = 9
                    If InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then bSucceed = True

                End If
            End If

            PassReject = bSucceed
        Catch exc As Exception
            Throw LANVOVEXError(exc, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Checks, in order: the GL/PL account, the credit account, that no live record already uses
    ''' the key, and that the tax pattern exists. Account errors are appended to the ByRef parameter
    ''' ErrorStr. Resource messages Msg1236 to Msg1239 go to the field Me.ErrorStr, so callers need
    ''' to read both.
    ''' </summary>
    Public Function IsValid(ByRef ErrorStr As String) As Boolean
        Dim lServerDate As Object
        Dim mobjOth As bOthPayTaxPattern
        Dim objAcs As bAccounts
        Dim cDataAccess As dOthPayGLPLMaster
        Dim dt As DataTable

        Try
            lServerDate = EntryDate
            ErrorStr = ""
            IsValid = True
            mobjOth = New bOthPayTaxPattern
            objAcs = New bAccounts
            cDataAccess = New dOthPayGLPLMaster
            'Check the validity of GLPLAcNo
            If objAcs.GetRecord(mvarGlPlAcNo, Nothing, 0, 0, True, True) Then
                If objAcs.BaseType = 1 Then
                    If objAcs.IsValidAccount = False Then
                        ErrorStr = ErrorStr & GlPlAcNo & " - " & objAcs.ErrorStr
                        IsValid = False
                    End If
                Else
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1236") & "|"
                    IsValid = False
                    Exit Function
                End If
            Else
                ErrorStr = ErrorStr & mvarGlPlAcNo & " - " & objAcs.ErrorStr
                IsValid = False
                Exit Function
            End If

            'Check the validity of CreditGLAcNo
            If objAcs.GetRecord(AcNoForCredit, Nothing, 0, 0, True, True) Then
                If objAcs.BaseType = 1 Then
                    If objAcs.IsValidAccount = False Then
                        ErrorStr = ErrorStr & AcNoForCredit & " - " & objAcs.ErrorStr
                        IsValid = False
                    End If
                Else
                    Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1237") & "|"
                    IsValid = False
                End If
            Else
                ErrorStr = ErrorStr & AcNoForCredit & " - " & objAcs.ErrorStr & "|"
                IsValid = False
            End If
            ' The duplicate check runs only when both accounts passed. A stored row with a null
            ' status, or status 9, is not treated as a duplicate; any other status, such as 1
            ' after a pass, adds Msg1238.
            If IsValid = True Then
                dt = cDataAccess.GetRecord(GlPlAcNo, Nothing)
                If dt Is Nothing Then
                ElseIf dt.Rows.Count > 0 Then
                    If Not (IsDBNull(dt.Rows(0)("Status"))) Then
                        If dt.Rows(0)("Status") <> 9 Then
                            IsValid = False
                            Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1238") & "|"
                        End If
                    End If
                End If


            End If
            ' Runs regardless of the earlier results, unless an early exit happened. A
            ' TaxPatternNo with no rows in the pattern list adds Msg1239.
            If mobjOth.GetListForPatternNo(Me.TaxPatternNo).Rows.Count = 0 Then
                Me.ErrorStr = Me.ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1239") & "|"
                IsValid = False
            End If


        Catch exc As Exception
            Throw LANVOVEXError(exc, "IsValid", g_modName)
        Finally
            objAcs = Nothing
            mobjOth = Nothing
            cDataAccess = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works out the tax deducted at source for pAmount, using the tax pattern valid on
    ''' pWorkingDate. A stored record for pGLPLAcNo is expected; with none, Rows(0) throws and the
    ''' error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetTDSAmount(ByVal pGLPLAcNo As Double, ByVal pAmount As Decimal, ByVal pWorkingDate As Object, ByRef pRetTDSAmount As Decimal) As Boolean
        ' Works from two reads: the data layer's row supplies TaxPatternNo, and a second
        ' bOthPayGLPLMaster instance confirms through GetRecord that the record exists. TDS
        ' applies only above the pattern's Limit. For example, with a rate of 10, a limit of 30000
        ' and an amount of 50000, the result is 50000 * 10 / 100 = 5000. An amount equal to or
        ' below the limit gives 0.
        Dim mobjOthPay As bOthPayTaxPattern
        Dim mobjOth As bOthPayGLPLMaster
        Dim rate As Single
        Dim dTDSAmount As Decimal
        Dim dAmtSlab As Decimal
        Dim cDataAccess As Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster
        Dim dt As DataTable

        Try
            mobjOth = New bOthPayGLPLMaster
            mobjOthPay = New bOthPayTaxPattern
            cDataAccess = New Solroza.Banking.CBS.CBSData.dOthPayGLPLMaster
            dt = cDataAccess.GetRecord(pGLPLAcNo, Nothing)
            ' The pattern is chosen by the caller's pWorkingDate, not the working date GetRecord
            ' uses, so the rate here can differ from TDSRate.
            If mobjOthPay.GetValidRecForPatNoDate(dt.Rows(0)("TaxPatternNo"), pWorkingDate) = True Then
                rate = mobjOthPay.Rate_Renamed
                dAmtSlab = mobjOthPay.Limit
                If mobjOth.GetRecord(pGLPLAcNo) = True Then
                    If pAmount > dAmtSlab Then
                        dTDSAmount = pAmount * rate / 100
                    End If
                Else
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1240") & "|"
                    pRetTDSAmount = 0
                    GetTDSAmount = False
                End If
                pRetTDSAmount = dTDSAmount
                Return True
            Else
                ' No pattern valid on pWorkingDate: Msg1241 is appended, the amount is set to 0
                ' and the result is False.
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1241") & "|"
                GetTDSAmount = False
                pRetTDSAmount = 0
            End If
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetTDSAmount", g_modName)
        Finally
            cDataAccess = Nothing
            mobjOthPay = Nothing
            mobjOth = Nothing
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the data layer's pattern list through unchanged; no local state is touched.
    ''' </summary>
    Public Function GetListForOthPattern() As DataTable
        Dim cDataAccess As dOthPayGLPLMaster

        Try
            cDataAccess = New dOthPayGLPLMaster
            GetListForOthPattern = cDataAccess.GetListForOthPattern()
        Catch exc As Exception
            Throw LANVOVEXError(exc, "GetListForOthPattern", g_modName)
        End Try
    End Function

    '** PRIVATE SUB USED TO RECORD CHANGES IN THE DATABASE
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' CorrectedOpr, CorrectedNode and CorrectedBranchCode are set by the caller before saving and
    ''' are written into every change-history entry as operator, node and branch.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Shared working table: GetRecord fills it, InsertUpdateRecord may add a row to it,
    ''' RecordChanges reads it and FillRs writes it. Every method that uses it works on row 0 only.
    ''' </summary>
    Private rsMain As System.Data.DataTable
    Private dr As System.Data.DataRow

    ''' <summary>
    ''' Compares each column of row 0 of rsMain, as last loaded, with the current property and
    ''' records one AddChanges entry per difference, giving old and new values. EntryNode and
    ''' Supervisor are not compared, so changes to them add no entry. It depends on
    ''' InsertUpdateRecord calling it before FillRs.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim objChanges As bChangeHistory
            Dim dttable As DataTable
            Dim lServerDate As Object

            ' Defaults the branch to 9999, as the insert path does, before that value is used for
            ' the working date and every entry.
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999

            lServerDate = FetchWorkingDate(CorrectedBranchCode)
            iBatchID = CInt((New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.BatchID))

            dttable = rsMain
            objChanges = New bChangeHistory

            If GetDoubleValue(rsMain.Rows(0)("GlPlAcNo")) <> GlPlAcNo Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "GlPlAcNo", CStr(GetDoubleValue(rsMain.Rows(0)("GlPlAcNo"))), "Old GlPlAcNo : " & CStr(GetDoubleValue(rsMain.Rows(0)("GlPlAcNo"))), CStr(GlPlAcNo), "New GlPlAcNo: " & CStr(GlPlAcNo), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("IsTaxApplicable")) <> IsTaxApplicable Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "IsTaxApplicable", CStr(GetShortValue(rsMain.Rows(0)("IsTaxApplicable"))), "Old IsTaxApplicable : " & CStr(GetShortValue(rsMain.Rows(0)("IsTaxApplicable"))), CStr(IsTaxApplicable), "New IsTaxApplicable: " & CStr(IsTaxApplicable), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            ' String columns are compared after trimming. DBNull.ToString() gives "", and "" &
            ' value turns a Nothing property into "", so a null column against an empty property
            ' counts as unchanged. For example, a stored " A1 " against a property of "A1" logs
            ' nothing.
            If (rsMain.Rows(0)("TaxPatternNo").ToString().Trim()) <> ("" & TaxPatternNo).Trim() Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "TaxPatternNo", CStr(rsMain.Rows(0)("TaxPatternNo").ToString().Trim()), "Old TaxPatternNo : " & CStr(rsMain.Rows(0)("TaxPatternNo").ToString().Trim()), CStr(("" & TaxPatternNo).Trim()), "New TaxPatternNo: " & CStr(("" & TaxPatternNo).Trim()), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If (rsMain.Rows(0)("TaxPatternNo").ToString().Trim()) <> ("" & TaxPatternNo).Trim() Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "TaxPatternNo", CStr(rsMain.Rows(0)("TaxPatternNo").ToString().Trim()), "Old TaxPatternNo : " & CStr(rsMain.Rows(0)("TaxPatternNo").ToString().Trim()), CStr(("" & TaxPatternNo).Trim()), "New TaxPatternNo: " & CStr(("" & TaxPatternNo).Trim()), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("IsSTaxApplicable")) <> IsSTaxApplicable Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "IsSTaxApplicable", CStr(GetShortValue(rsMain.Rows(0)("IsSTaxApplicable"))), "Old IsSTaxApplicable : " & CStr(GetShortValue(rsMain.Rows(0)("IsSTaxApplicable"))), CStr(IsSTaxApplicable), "New IsSTaxApplicable: " & CStr(IsSTaxApplicable), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If (rsMain.Rows(0)("STaxPatternNo").ToString().Trim()) <> ("" & STaxPatternNo).Trim() Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "STaxPatternNo", CStr(rsMain.Rows(0)("STaxPatternNo").ToString().Trim()), "Old STaxPatternNo : " & CStr(rsMain.Rows(0)("STaxPatternNo").ToString().Trim()), CStr(("" & STaxPatternNo).Trim()), "New STaxPatternNo: " & CStr(("" & STaxPatternNo).Trim()), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If (rsMain.Rows(0)("Clause").ToString().Trim()) <> ("" & Clause).Trim() Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "Clause", CStr(rsMain.Rows(0)("Clause").ToString().Trim()), "Old Clause : " & CStr(rsMain.Rows(0)("Clause").ToString().Trim()), CStr(("" & Clause).Trim()), "New Clause: " & CStr(("" & Clause).Trim()), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If (rsMain.Rows(0)("CertificateNo").ToString().Trim()) <> ("" & CertificateNo).Trim() Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "CertificateNo", CStr(rsMain.Rows(0)("CertificateNo").ToString().Trim()), "Old CertificateNo : " & CStr(rsMain.Rows(0)("CertificateNo").ToString().Trim()), CStr(("" & CertificateNo).Trim()), "New CertificateNo: " & CStr(("" & CertificateNo).Trim()), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If (rsMain.Rows(0)("ReturnFormNo").ToString().Trim()) <> ("" & ReturnFormNo).Trim() Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "ReturnFormNo", CStr(rsMain.Rows(0)("ReturnFormNo").ToString().Trim()), "Old ReturnFormNo : " & CStr(rsMain.Rows(0)("ReturnFormNo").ToString().Trim()), CStr(("" & ReturnFormNo).Trim()), "New ReturnFormNo: " & CStr(("" & ReturnFormNo).Trim()), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetDoubleValue(rsMain.Rows(0)("AcNoForCredit")) <> AcNoForCredit Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "AcNoForCredit", CStr(GetDoubleValue(rsMain.Rows(0)("AcNoForCredit"))), "Old AcNoForCredit : " & CStr(GetDoubleValue(rsMain.Rows(0)("AcNoForCredit"))), CStr(AcNoForCredit), "New AcNoForCredit: " & CStr(AcNoForCredit), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0)("Operator")) <> Operator_Renamed Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "Operator", CStr(GetIntegerValue(rsMain.Rows(0)("Operator"))), "Old Operator : " & CStr(GetIntegerValue(rsMain.Rows(0)("Operator"))), CStr(Operator_Renamed), "New Operator: " & CStr(Operator_Renamed), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0)("IsAuthorised")) <> IsAuthorised Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "IsAuthorised", CStr(GetShortValue(rsMain.Rows(0)("IsAuthorised"))), "Old IsAuthorised : " & CStr(GetShortValue(rsMain.Rows(0)("IsAuthorised"))), CStr(IsAuthorised), "New IsAuthorised: " & CStr(IsAuthorised), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            If GetIntegerValue(rsMain.Rows(0)("AuthoriseNode")) <> AuthoriseNode Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "AuthoriseNode", CStr(GetIntegerValue(rsMain.Rows(0)("AuthoriseNode"))), "Old AuthoriseNode : " & CStr(GetIntegerValue(rsMain.Rows(0)("AuthoriseNode"))), CStr(AuthoriseNode), "New AuthoriseNode: " & CStr(AuthoriseNode), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            ' Status is read through GetShortValue and compared with the Integer property. For
            ' example, PassReject moving a record from 0 to 1 logs "Old Status : 0" and "New
            ' Status: 1".
            If GetShortValue(rsMain.Rows(0)("Status")) <> Status Then
                bDataChanged = True
                Call objChanges.AddChanges(CorrectedBranchCode, iBatchID, "OthPayGLPLMaster", "Status", CStr(GetShortValue(rsMain.Rows(0)("Status"))), "Old Status : " & CStr(GetShortValue(rsMain.Rows(0)("Status"))), CStr(Status), "New Status: " & CStr(Status), GlPlAcNo, 0, lServerDate, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, GlPlAcNo, 0, Nothing, Nothing)
            End If
            dttable = Nothing
        Catch exc As Exception
            Throw LANVOVEXError(exc, "RecordChanges", g_modName)
        End Try

    End Sub


End Class
