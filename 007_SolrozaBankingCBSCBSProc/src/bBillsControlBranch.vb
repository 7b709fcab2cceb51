' Loads, validates and saves one branch's bills control settings, copying them between a DataTable
' row and typed properties. GetRecord or GetRecForBasenCallCode fetch rows through
' dBillsControlBranch into rsMain, and FillProperties copies the first row into the properties.
' InsertUpdateRecord writes the properties back through FillRs. When it updates an existing row,
' RecordChanges first logs each changed column to bChangeHistory. IsValid checks the properties
' against BaseType and callingCode and collects pipe-terminated messages in ErrorStr. rsMain is
' shared by all of these, so an update of an existing row needs a prior load into it.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Every load, save and audit step works on the single DataTable rsMain and on the backing fields
''' of the properties below.
''' </summary>
Public Class bBillsControlBranch
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every handler, and the result is rethrown, so
    ''' errors carry this class and method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBillsControlBranch"

    ''' <summary>
    ''' BaseType and callingCode are neither read by FillProperties nor written by FillRs, so the
    ''' caller must set them. IsValid stops at once with Msg0075 when BaseType is 0 or callingCode
    ''' is blank.
    ''' </summary>
    Public Property BaseType() As Short
        Get
            Return mvarBaseType
        End Get
        Set(ByVal Value As Short)
            mvarBaseType = Value
        End Set
    End Property

    Public Property callingCode() As String
        Get
            Return mvarcallingCode
        End Get
        Set(ByVal Value As String)
            mvarcallingCode = Value
        End Set
    End Property

    ''' <summary>
    ''' BranchCode and Code together pick the row in GetRecord and InsertUpdateRecord. FillRs stores
    ''' a value of 0 as DBNull, and FillProperties reads DBNull back as 0.
    ''' </summary>
    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarCode As Short
    Public Property Code() As Short
        Get
            Return mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    ''' <summary>
    ''' For the OCC group of base types, fValidOCCCtrl requires this to be at least 1. A value of 0
    ''' fails with Msg0078, and so does a never-loaded default.
    ''' </summary>
    Private mvarlastrunningNo As Integer
    Public Property lastrunningNo() As Integer
        Get
            Return mvarlastrunningNo
        End Get
        Set(ByVal Value As Integer)
            mvarlastrunningNo = Value
        End Set
    End Property
    Private mvarobcadvSchNo As String
    Public Property obcadvSchNo() As String
        Get
            Return mvarobcadvSchNo
        End Get
        Set(ByVal Value As String)
            mvarobcadvSchNo = Value
        End Set
    End Property
    ''' <summary>
    ''' For the OCC group of base types this must not be negative. Zero passes validation, but
    ''' FillRs then stores it as DBNull.
    ''' </summary>
    Private mvarintdayschqpur As Short
    Public Property intdayschqpur() As Short
        Get
            Return mvarintdayschqpur
        End Get
        Set(ByVal Value As Short)
            mvarintdayschqpur = Value
        End Set
    End Property
    ''' <summary>
    ''' fValidOCCCtrl accepts 0 through 100 inclusive for the OCC group. For example, 100 passes and
    ''' 100.01 fails with Msg0080.
    ''' </summary>
    Private mvarintexchratechqpur As Decimal
    Public Property intexchratechqpur() As Decimal
        Get
            Return mvarintexchratechqpur
        End Get
        Set(ByVal Value As Decimal)
            mvarintexchratechqpur = Value
        End Set
    End Property
    ''' <summary>
    ''' This has the same inclusive 0 to 100 range as intexchratechqpur for the OCC group. A value
    ''' outside it fails with Msg0081.
    ''' </summary>
    Private mvaroverdueintratechqpur As Decimal
    Public Property overdueintratechqpur() As Decimal
        Get
            Return mvaroverdueintratechqpur
        End Get
        Set(ByVal Value As Decimal)
            mvaroverdueintratechqpur = Value
        End Set
    End Property
    Private mvarmaxdayslimitchqpur As Short
    Public Property maxdayslimitchqpur() As Short
        Get
            Return mvarmaxdayslimitchqpur
        End Get
        Set(ByVal Value As Short)
            mvarmaxdayslimitchqpur = Value
        End Set
    End Property
    Private mvarintratebeyondmaxdays As Decimal
    Public Property intratebeyondmaxdays() As Decimal
        Get
            Return mvarintratebeyondmaxdays
        End Get
        Set(ByVal Value As Decimal)
            mvarintratebeyondmaxdays = Value
        End Set
    End Property
    Private mvarminintchqpur As Decimal
    Public Property minintchqpur() As Decimal
        Get
            Return mvarminintchqpur
        End Get
        Set(ByVal Value As Decimal)
            mvarminintchqpur = Value
        End Set
    End Property
    Private mvardefpostagepattern As Integer
    Public Property defpostagepattern() As Integer
        Get
            Return mvardefpostagepattern
        End Get
        Set(ByVal Value As Integer)
            mvardefpostagepattern = Value
        End Set
    End Property
    Private mvardefchargespattern As Integer
    Public Property defchargespattern() As Integer
        Get
            Return mvardefchargespattern
        End Get
        Set(ByVal Value As Integer)
            mvardefchargespattern = Value
        End Set
    End Property
    Private mvarchargeperreminder As Decimal
    Public Property chargeperreminder() As Decimal
        Get
            Return mvarchargeperreminder
        End Get
        Set(ByVal Value As Decimal)
            mvarchargeperreminder = Value
        End Set
    End Property
    Private mvardefchqreturnpattern As Short
    Public Property defchqreturnpattern() As Short
        Get
            Return mvardefchqreturnpattern
        End Get
        Set(ByVal Value As Short)
            mvardefchqreturnpattern = Value
        End Set
    End Property
    Private mvarBaseType As Short
    Private mvarcallingCode As String
    ''' <summary>
    ''' The four SelfBr strings and PartyNature are checked only for the ICC base type. Each must be
    ''' non-blank and at most 2 characters after trimming.
    ''' </summary>
    Private mvarSelfBrAdvSubTrfCode As String
    Private mvarSelfBrDDIssueSchdNo As String
    Private mvarSelfBrAdvSchdNo As String
    Private mvarSelfBrDDIssueSubTrfCode As String
    Private mvarPartyNature As String
    ''' <summary>
    ''' The DD signatory values follow the numeric round trip: 0 is saved as DBNull, and DBNull
    ''' loads back as 0.
    ''' </summary>
    Private mvarDDAuthoSign1 As Short
    Private mvarDDAuthoSign2 As Short
    ''' <summary>
    ''' rsMain holds the row last loaded or prepared for saving. FillProperties, FillRs and
    ''' RecordChanges all read or write its first row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' mBillsControl is created in the constructor. It is reloaded as a side effect by
    ''' GetRecForBasenCallCode and by IsValid.
    ''' </summary>
    Public mBillsControl As bBillsControl
    ''' <summary>
    ''' ErrorStr is reset by IsValid. Each failed check appends its message followed by "|", so
    ''' several failures come back in one string.
    ''' </summary>
    Public ErrorStr As String
    Public AddEdit As AcAddEditEnum

    Public Property DDAuthoSign1() As Short
        Get
            Return mvarDDAuthoSign1
        End Get
        Set(ByVal Value As Short)
            mvarDDAuthoSign1 = Value
        End Set
    End Property
    Public Property DDAuthoSign2() As Short
        Get
            Return mvarDDAuthoSign2
        End Get
        Set(ByVal Value As Short)
            mvarDDAuthoSign2 = Value
        End Set
    End Property
    Public Property SelfBrAdvSubTrfCode() As String
        Get
            Return mvarSelfBrAdvSubTrfCode
        End Get
        Set(ByVal Value As String)
            mvarSelfBrAdvSubTrfCode = Value
        End Set
    End Property
    Public Property SelfBrDDIssueSchdNo() As String
        Get
            Return mvarSelfBrDDIssueSchdNo
        End Get
        Set(ByVal Value As String)
            mvarSelfBrDDIssueSchdNo = Value
        End Set
    End Property
    Public Property SelfBrAdvSchdNo() As String
        Get
            Return mvarSelfBrAdvSchdNo
        End Get
        Set(ByVal Value As String)
            mvarSelfBrAdvSchdNo = Value
        End Set
    End Property
    Public Property SelfBrDDIssueSubTrfCode() As String
        Get
            Return mvarSelfBrDDIssueSubTrfCode
        End Get
        Set(ByVal Value As String)
            mvarSelfBrDDIssueSubTrfCode = Value
        End Set
    End Property
    Public Property PartyNature() As String
        Get
            Return mvarPartyNature
        End Get
        Set(ByVal Value As String)
            mvarPartyNature = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies the first row of rsMain into the properties, mapping DBNull to 0 for numbers and to
    ''' "" for strings. This is the inverse of FillRs, so a column stored as DBNull loads as 0 and
    ''' is saved again as DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Dim tmptable As DataTable
        Try

            tmptable = rsMain
            With tmptable
                ' Only the first row of rsMain is read, so rsMain must hold at least one row. IIf
                ' returns Object, and the assignment converts it to the property type at run time.
                ' A stored value outside the range of a Short property raises an overflow, which
                ' is rethrown through LANVOVEXError.
                BranchCode = IIf(IsDBNull(.Rows(0).Item("branchcode")), 0, .Rows(0).Item("branchcode"))
                Code = IIf(IsDBNull(.Rows(0).Item("code")), 0, .Rows(0).Item("code"))
                lastrunningNo = IIf(IsDBNull(.Rows(0).Item("lastrunningNo")), 0, .Rows(0).Item("lastrunningNo"))
                ' String columns map DBNull to "", which is the value FillRs and the ICC checks
                ' treat as empty.
                obcadvSchNo = IIf(IsDBNull(.Rows(0).Item("obcadvSchNo")), "", .Rows(0).Item("obcadvSchNo"))
                intdayschqpur = IIf(IsDBNull(.Rows(0).Item("intdayschqpur")), 0, .Rows(0).Item("intdayschqpur"))
                intexchratechqpur = IIf(IsDBNull(.Rows(0).Item("intexchratechqpur")), 0, .Rows(0).Item("intexchratechqpur"))
                overdueintratechqpur = IIf(IsDBNull(.Rows(0).Item("overdueintratechqpur")), 0, .Rows(0).Item("overdueintratechqpur"))
                maxdayslimitchqpur = IIf(IsDBNull(.Rows(0).Item("maxdayslimitchqpur")), 0, .Rows(0).Item("maxdayslimitchqpur"))
                intratebeyondmaxdays = IIf(IsDBNull(.Rows(0).Item("intratebeyondmaxdays")), 0, .Rows(0).Item("intratebeyondmaxdays"))
                minintchqpur = IIf(IsDBNull(.Rows(0).Item("minintchqpur")), 0, .Rows(0).Item("minintchqpur"))

                defpostagepattern = IIf(IsDBNull(.Rows(0).Item("defpostagepattern")), 0, .Rows(0).Item("defpostagepattern"))
                defchargespattern = IIf(IsDBNull(.Rows(0).Item("defchargespattern")), 0, .Rows(0).Item("defchargespattern"))
                chargeperreminder = IIf(IsDBNull(.Rows(0).Item("chargeperreminder")), 0, .Rows(0).Item("chargeperreminder"))
                defchqreturnpattern = IIf(IsDBNull(.Rows(0).Item("defchqreturnpattern")), 0, .Rows(0).Item("defchqreturnpattern"))
                DDAuthoSign1 = IIf(IsDBNull(.Rows(0).Item("DDAuthoSign1")), 0, .Rows(0).Item("DDAuthoSign1"))
                DDAuthoSign2 = IIf(IsDBNull(.Rows(0).Item("DDAuthoSign2")), 0, .Rows(0).Item("DDAuthoSign2"))
                SelfBrAdvSubTrfCode = IIf(IsDBNull(.Rows(0).Item("SelfBrAdvSubTrfCode")), "", .Rows(0).Item("SelfBrAdvSubTrfCode"))
                SelfBrDDIssueSchdNo = IIf(IsDBNull(.Rows(0).Item("SelfBrDDIssueSchdNo")), "", .Rows(0).Item("SelfBrDDIssueSchdNo"))
                SelfBrAdvSchdNo = IIf(IsDBNull(.Rows(0).Item("SelfBrAdvSchdNo")), "", .Rows(0).Item("SelfBrAdvSchdNo"))
                SelfBrDDIssueSubTrfCode = IIf(IsDBNull(.Rows(0).Item("SelfBrDDIssueSubTrfCode")), "", .Rows(0).Item("SelfBrDDIssueSubTrfCode"))
                PartyNature = IIf(IsDBNull(.Rows(0).Item("PartyNature")), "", .Rows(0).Item("PartyNature"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain, storing 0 or "" as DBNull. For example,
    ''' a minintchqpur of 0 is saved as DBNull rather than 0. The row must already exist, because
    ''' InsertUpdateRecord adds or loads it before calling this.
    ''' </summary>
    Private Sub FillRs()
        Dim tmptable As DataTable
        Try
            tmptable = rsMain
            With tmptable
                .Rows(0).Item("branchcode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("lastrunningNo") = IIf(lastrunningNo = 0, DBNull.Value, lastrunningNo)
                ' In Visual Basic a string equal to Nothing compares equal to "", so an unset
                ' string property is also stored as DBNull.
                .Rows(0).Item("obcadvSchNo") = IIf(obcadvSchNo = "", DBNull.Value, obcadvSchNo)
                .Rows(0).Item("intdayschqpur") = IIf(intdayschqpur = 0, DBNull.Value, intdayschqpur)
                .Rows(0).Item("intexchratechqpur") = IIf(intexchratechqpur = 0, DBNull.Value, intexchratechqpur)
                .Rows(0).Item("overdueintratechqpur") = IIf(overdueintratechqpur = 0, DBNull.Value, overdueintratechqpur)
                .Rows(0).Item("maxdayslimitchqpur") = IIf(maxdayslimitchqpur = 0, DBNull.Value, maxdayslimitchqpur)
                .Rows(0).Item("intratebeyondmaxdays") = IIf(intratebeyondmaxdays = 0, DBNull.Value, intratebeyondmaxdays)
                .Rows(0).Item("minintchqpur") = IIf(minintchqpur = 0, DBNull.Value, minintchqpur)
                .Rows(0).Item("defpostagepattern") = IIf(defpostagepattern = 0, DBNull.Value, defpostagepattern)
                .Rows(0).Item("defchargespattern") = IIf(defchargespattern = 0, DBNull.Value, defchargespattern)
                .Rows(0).Item("chargeperreminder") = IIf(chargeperreminder = 0, DBNull.Value, chargeperreminder)
                .Rows(0).Item("defchqreturnpattern") = IIf(defchqreturnpattern = 0, DBNull.Value, defchqreturnpattern)
                .Rows(0).Item("DDAuthoSign1") = IIf(DDAuthoSign1 = 0, DBNull.Value, DDAuthoSign1)
                .Rows(0).Item("DDAuthoSign2") = IIf(DDAuthoSign2 = 0, DBNull.Value, DDAuthoSign2)
                .Rows(0).Item("SelfBrAdvSubTrfCode") = IIf(SelfBrAdvSubTrfCode = "", DBNull.Value, SelfBrAdvSubTrfCode)
                .Rows(0).Item("SelfBrDDIssueSchdNo") = IIf(SelfBrDDIssueSchdNo = "", DBNull.Value, SelfBrDDIssueSchdNo)
                .Rows(0).Item("SelfBrAdvSchdNo") = IIf(SelfBrAdvSchdNo = "", DBNull.Value, SelfBrAdvSchdNo)
                .Rows(0).Item("SelfBrDDIssueSubTrfCode") = IIf(SelfBrDDIssueSubTrfCode = "", DBNull.Value, SelfBrDDIssueSubTrfCode)
                .Rows(0).Item("PartyNature") = IIf(PartyNature = "", DBNull.Value, PartyNature)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' mBillsControl must exist before GetRecForBasenCallCode or IsValid is called, because both
    ''' call through it.
    ''' </summary>
    Public Sub New()
        mBillsControl = New bBillsControl
    End Sub

    Public Function SaveAll() As Boolean

    End Function

    ''' <summary>
    ''' Returns True and fills the properties when a row exists for the branch and control code.
    ''' Otherwise it falls through and returns the default, False, leaving the properties unchanged,
    ''' although rsMain now holds the empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillCtrlCode As Integer) As Boolean
        Dim lObj As dBillsControlBranch
        Try
            lObj = New dBillsControlBranch
            rsMain = lObj.GetRecord(pBranchCode, pBillCtrlCode, "")

            ' Only when at least one row came back is it safe for FillProperties to read Rows(0).
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            lObj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Loads the branch row for a base type and calling code. On a match it also reloads
    ''' mBillsControl for the same base type and calling code, then fills the properties and returns
    ''' True. The result of the mBillsControl call is not checked here.
    ''' </summary>
    Public Function GetRecForBasenCallCode(ByRef pBaseType As Short, ByRef pCallingCode As String, ByRef pBranchCode As Integer) As Boolean
        Dim lObj As dBillsControlBranch
        Try

            lObj = New dBillsControlBranch
            rsMain = lObj.GetRecForBaseAndCallingCode(pBaseType, pCallingCode, pBranchCode, "")

            If rsMain.Rows.Count <> 0 Then
                mBillsControl.GetRecForBaseAndCallingCode(pBaseType, pCallingCode)
                FillProperties()
                Return True
            Else
                ' Exit Function leaves the return value at False. rsMain keeps the empty table.
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForBasenCallCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties as a new row or over an existing one. An Update on an existing row logs
    ''' the changes first, and an Update with no stored row becomes an insert. It returns the data
    ''' layer's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim lObj As dBillsControlBranch
        Dim rsTable As DataTable
        Dim rsNewRow As DataRow
        Dim lRet As Boolean
        Try
            lObj = New dBillsControlBranch
            Select Case UpdateMode
                Case DataUpdateEnum.Update
                    ' This lookup only decides between insert and update. It is not assigned to
                    ' rsMain, so the update path writes into whatever row rsMain already holds
                    ' from an earlier load.
                    rsTable = lObj.GetRecord(BranchCode, Code, "")
                    If rsTable.Rows.Count = 0 Then
                        ' The "99" string is converted to the Integer parameter. A new row is
                        ' appended to the returned table, and because FillRs writes into Rows(0),
                        ' this path expects the lookup to return no rows so that the new row is
                        ' row 0.
                        rsMain = lObj.GetRecord(BranchCode, "99", "")
                        rsNewRow = rsMain.NewRow
                        rsMain.Rows.Add(rsNewRow)
                    Else
                        ' RecordChanges must run before FillRs. It reads the old values from
                        ' rsMain, and FillRs then overwrites them with the property values.
                        RecordChanges()
                    End If
                Case Else
                    ' Any mode other than Update always prepares a new row the same way as the
                    ' missing-row branch above.
                    rsMain = lObj.GetRecord(BranchCode, "99", "")
                    rsNewRow = rsMain.NewRow
                    rsMain.Rows.Add(rsNewRow)
            End Select

            ' Whichever branch ran, FillRs now copies the properties into Rows(0) of rsMain, which
            ' the data layer then inserts or updates.
            FillRs()
            lRet = lObj.InsertUpdateRecord(rsMain)
            lObj = Nothing
            Return lRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever bCommission.GetPatternList gives for pValueType. No return type is
    ''' declared, so the result is typed Object.
    ''' </summary>
    Private Function fGetCommiPostReturnList(ByVal pValueType As ChargesPatternIdEnum)
        Dim lObj As bCommission
        Try
            lObj = New bCommission
            Return lObj.GetPatternList(pValueType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCommiPostReturnList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns False when any check fails. The three early exits skip the checks after them, and
    ''' the Msg0076 failure does not, so ErrorStr can hold several messages.
    ''' </summary>
    Public Function IsValid() As Boolean
        ErrorStr = ""
        IsValid = True
        Try
            ' A missing base type or calling code exits at once, since the later base control
            ' lookup and the type switch both depend on them.
            If BaseType = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0075") & "|"
                IsValid = False
                Exit Function
            End If
            If callingCode = "" Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0075") & "|"
                IsValid = False
                Exit Function
            End If

            ' As a side effect this call reloads mBillsControl. A missing base control is recorded
            ' but validation continues, so code and type errors can follow it.
            If Not mBillsControl.GetRecForBaseAndCallingCode(BaseType, callingCode) Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0076") & "|" : IsValid = False
            ' A control code of 0 stops validation before the type-specific checks.
            If Code = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0077") & "|"
                IsValid = False
                Exit Function
            End If

            ' Six base types share the OCC checks and the ICC type has its own. Any other BaseType
            ' gets no extra checks and passes if the earlier checks did.
            Select Case BaseType
                Case BillsControlTypeEnum.iDDControl, _
                        BillsControlTypeEnum.iUPControl, _
                        BillsControlTypeEnum.iMTControl, _
                        BillsControlTypeEnum.iOutwardBillControl, _
                        BillsControlTypeEnum.iBillPaymentControl, _
                        BillsControlTypeEnum.iMailTransferControl
                    If Not fValidOCCCtrl() Then IsValid = False
                Case BillsControlTypeEnum.iICCCOntrol
                    If Not fValidICCCtrl() Then IsValid = False
            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' All four checks always run, and each failure appends its own message. For example,
    ''' lastrunningNo 0 and intexchratechqpur 150 together add Msg0078 and Msg0080.
    ''' </summary>
    Private Function fValidOCCCtrl() As Boolean
        fValidOCCCtrl = True
        Try
            With Me
                If .lastrunningNo < 1 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0078") & "|"
                    fValidOCCCtrl = False
                End If
                If .intdayschqpur < 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0079") & "|"
                    fValidOCCCtrl = False
                End If
                ' Because Or evaluates both comparisons, the range test is the same as checking
                ' that the value is not between 0 and 100 inclusive.
                If .intexchratechqpur < 0 Or .intexchratechqpur > 100 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0080") & "|"
                    fValidOCCCtrl = False
                End If
                If .overdueintratechqpur < 0 Or .overdueintratechqpur > 100 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0081") & "|"
                    fValidOCCCtrl = False
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidOCCCtrl", gModuleName)
        End Try


    End Function
    ''' <summary>
    ''' Each of the five strings is tested in turn for blankness and then for a trimmed length over
    ''' 2. Only the PartyNature blank case exits early, and since it is the last check, every
    ''' earlier message is already recorded.
    ''' </summary>
    Private Function fValidICCCtrl() As Boolean
        fValidICCCtrl = True
        Try
            With Me
                ' The IsNullOrEmpty test comes first, so Trim is never called on Nothing.
                If String.IsNullOrEmpty(.SelfBrAdvSubTrfCode) OrElse .SelfBrAdvSubTrfCode.Trim = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0082") + "|"
                    fValidICCCtrl = False
                Else
                    ' Length is measured after trimming. For example, " AB " counts as 2
                    ' characters and passes, and "ABC" fails with Msg0083.
                    If Len(Trim(.SelfBrAdvSubTrfCode)) > 2 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0083") + "|"
                        fValidICCCtrl = False
                    End If
                End If

                If String.IsNullOrEmpty(.SelfBrDDIssueSchdNo) OrElse .SelfBrDDIssueSchdNo.Trim = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0084") + "|"
                    fValidICCCtrl = False
                Else
                    If Len(Trim(.SelfBrDDIssueSchdNo)) > 2 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0085") + "|"
                        fValidICCCtrl = False
                    End If
                End If
                If String.IsNullOrEmpty(.SelfBrAdvSchdNo) OrElse .SelfBrAdvSchdNo.Trim = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0086") + "|"
                    fValidICCCtrl = False
                Else
                    If Len(Trim(.SelfBrAdvSchdNo)) > 2 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0087") + "|"
                        fValidICCCtrl = False
                    End If
                End If
                If String.IsNullOrEmpty(.SelfBrDDIssueSubTrfCode) OrElse .SelfBrDDIssueSubTrfCode.Trim = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0088") + "|"
                    fValidICCCtrl = False
                Else
                    If Len(Trim(.SelfBrDDIssueSubTrfCode)) > 2 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0089") + "|"
                        fValidICCCtrl = False
                    End If
                End If
                If String.IsNullOrEmpty(.PartyNature) OrElse .PartyNature.Trim = "" Then
                    ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0090") + "|"
                    fValidICCCtrl = False
                    Exit Function
                Else
                    If Len(Trim(.PartyNature)) > 2 Then
                        ErrorStr = ErrorStr + GetBusinessMessage(BusinessResource.CommonResource, "Msg0091") + "|"
                        fValidICCCtrl = False
                    End If
                End If

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fValidICCCtrl", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the data layer for the next OCC/OBC number of a branch and bills type, and
    ''' returns it as a Double.
    ''' </summary>
    Public Function fGetNextOCCOBCNumber(ByVal pBranchCode As Integer, ByVal pBillsType As Integer) As Double
        Dim lObj As dBillsControlBranch
        Try
            lObj = New dBillsControlBranch
            fGetNextOCCOBCNumber = lObj.fGetOCCOBCNumber(pBranchCode, pBillsType)
            lObj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetNextOCCOBCNumber", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' bDataChanged is set to True by RecordChanges when any audited column differs.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' iBatchID is overwritten with a new batch id on each RecordChanges call. Every change entry
    ''' from that call shares this id.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' LastCorrectionOpr is passed unchanged into each change history entry, so the caller must set
    ''' it before an update.
    ''' </summary>
    Public LastCorrectionOpr As Integer

    ''' <summary>
    ''' Compares the stored values in the first row of rsMain with the current properties. For every
    ''' audited column that differs, it adds one old/new entry to bChangeHistory, all under the same
    ''' batch id and working date. For example, a stored intdayschqpur of 15 against a property of
    ''' 20 records old "15" and new "20". The branchcode and code columns are read but not audited.
    ''' </summary>
    Private Sub RecordChanges()
        Dim lngControlCode As Short
        Dim iRecCount As Integer
        Dim mModifiedData As bChangeHistory
        Dim lastTranID As Integer
        Dim intCommissionOnCheques As Decimal
        Dim intDaysDIsplayCheque As Short
        Dim intChequeReturnPattern As Short
        Dim IntCommissionPattern As Decimal
        Dim IntChargesPattern As Short
        Dim IntPostagePattern As Integer
        Dim IntContinuationPattern As Integer
        Dim DecimalMinIntChqPur As Decimal
        Dim DecimalChargePerReminder As Decimal
        Dim intDDAuthoSign1 As Short
        Dim intDDAuthoSign2 As Short
        Dim DDAuthoRepresentTrfCode As String
        Dim DDAuthoIssueSchdNo As String
        Dim strSelfBrDDIssueSchdNo As String
        Dim DDAuthoRepresentSchdNo As String
        Dim DDAuthoIssueTrfCode As String
        Dim strPartyNature As String
        Dim MinIntOnChequs As Decimal
        Dim lCorrectionFinYear As Short
        Dim lReferenceNo As Short
        Dim WorkingDate As Object
        Try

            ' The financial year passed to AddChanges is always 1, converted through Val.
            ' lReferenceNo is never assigned, so it is passed as 0.
            lCorrectionFinYear = 1
            ' The working date of BranchCode is fetched once, so every entry of this call carries
            ' the same date.
            WorkingDate = FetchWorkingDate(BranchCode)
            ' A fresh batch id is taken before any comparison. A call that finds no differences
            ' still consumes one number.
            iBatchID = GetCorrectionBatchID()
            ' DBNull maps to 0 or "" here, as in FillProperties. A column stored as DBNull
            ' therefore matches a property of 0 or "" and produces no entry.
            With rsMain
                lastTranID = IIf(IsDBNull(.Rows(0)("branchcode")), 0, .Rows(0)("branchcode"))
                lngControlCode = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                iRecCount = IIf(IsDBNull(.Rows(0)("lastrunningNo")), 0, .Rows(0)("lastrunningNo"))
                DDAuthoRepresentTrfCode = IIf(IsDBNull(.Rows(0)("obcadvSchNo")), "", .Rows(0)("obcadvSchNo"))
                intDaysDIsplayCheque = IIf(IsDBNull(.Rows(0)("intdayschqpur")), 0, .Rows(0)("intdayschqpur"))
                intCommissionOnCheques = IIf(IsDBNull(.Rows(0)("intexchratechqpur")), 0, .Rows(0)("intexchratechqpur"))
                MinIntOnChequs = IIf(IsDBNull(.Rows(0)("overdueintratechqpur")), 0, .Rows(0)("overdueintratechqpur"))
                IntChargesPattern = IIf(IsDBNull(.Rows(0)("maxdayslimitchqpur")), 0, .Rows(0)("maxdayslimitchqpur"))
                IntCommissionPattern = IIf(IsDBNull(.Rows(0)("intratebeyondmaxdays")), 0, .Rows(0)("intratebeyondmaxdays"))
                DecimalMinIntChqPur = IIf(IsDBNull(.Rows(0)("minintchqpur")), 0, .Rows(0)("minintchqpur"))

                IntPostagePattern = IIf(IsDBNull(.Rows(0)("defpostagepattern")), 0, .Rows(0)("defpostagepattern"))
                IntContinuationPattern = IIf(IsDBNull(.Rows(0)("defchargespattern")), 0, .Rows(0)("defchargespattern"))
                DecimalChargePerReminder = IIf(IsDBNull(.Rows(0)("chargeperreminder")), 0, .Rows(0)("chargeperreminder"))
                intChequeReturnPattern = IIf(IsDBNull(.Rows(0)("defchqreturnpattern")), 0, .Rows(0)("defchqreturnpattern"))
                intDDAuthoSign1 = IIf(IsDBNull(.Rows(0)("DDAuthoSign1")), 0, .Rows(0)("DDAuthoSign1"))
                intDDAuthoSign2 = IIf(IsDBNull(.Rows(0)("DDAuthoSign2")), 0, .Rows(0)("DDAuthoSign2"))
                DDAuthoIssueSchdNo = IIf(IsDBNull(.Rows(0)("SelfBrAdvSubTrfCode")), "", .Rows(0)("SelfBrAdvSubTrfCode"))
                strSelfBrDDIssueSchdNo = IIf(IsDBNull(.Rows(0)("SelfBrDDIssueSchdNo")), "", .Rows(0)("SelfBrDDIssueSchdNo"))
                DDAuthoRepresentSchdNo = IIf(IsDBNull(.Rows(0)("SelfBrAdvSchdNo")), "", .Rows(0)("SelfBrAdvSchdNo"))
                DDAuthoIssueTrfCode = IIf(IsDBNull(.Rows(0)("SelfBrDDIssueSubTrfCode")), "", .Rows(0)("SelfBrDDIssueSubTrfCode"))
                strPartyNature = IIf(IsDBNull(.Rows(0)("PartyNature")), "", .Rows(0)("PartyNature"))

            End With
            ' One bChangeHistory instance collects all entries of this call. AddChanges is called
            ' once per differing column.
            mModifiedData = New bChangeHistory

            ' Numeric old and new values are passed as strings through CStr, beside readable "Old
            ' ..." and "New ..." labels. Code is passed on each entry along with BranchCode.
            If iRecCount <> lastrunningNo Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "lastrunningNo", CStr(iRecCount), "Old lastrunningNo : " & iRecCount, CStr(lastrunningNo), "New lastrunningNo : " & lastrunningNo, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If DDAuthoRepresentTrfCode <> obcadvSchNo Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "obcadvSchNo", DDAuthoRepresentTrfCode, "Old obcadvSchNo : " & DDAuthoRepresentTrfCode, obcadvSchNo, "New obcadvSchNo : " & obcadvSchNo, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If intDaysDIsplayCheque <> intdayschqpur Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "intdayschqpur", CStr(intDaysDIsplayCheque), "Old intdayschqpur : " & CStr(intDaysDIsplayCheque), CStr(intdayschqpur), "New intdayschqpur : " & intdayschqpur, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If intCommissionOnCheques <> intexchratechqpur Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "intexchratechqpur", CStr(intCommissionOnCheques), "Old intexchratechqpur : " & CStr(intCommissionOnCheques), CStr(intexchratechqpur), "New intexchratechqpur : " & intexchratechqpur, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If MinIntOnChequs <> overdueintratechqpur Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "overdueintratechqpur", CStr(MinIntOnChequs), "Old overdueintratechqpur : " & CStr(MinIntOnChequs), CStr(overdueintratechqpur), "New overdueintratechqpur: " & overdueintratechqpur, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If IntChargesPattern <> maxdayslimitchqpur Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "maxdayslimitchqpur", CStr(IntChargesPattern), "Old maxdayslimitchqpur : " & CStr(IntChargesPattern), CStr(maxdayslimitchqpur), "New maxdayslimitchqpur : " & maxdayslimitchqpur, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If IntCommissionPattern <> intratebeyondmaxdays Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "intratebeyondmaxdays", CStr(IntCommissionPattern), "Old intratebeyondmaxdays : " & CStr(IntCommissionPattern), CStr(intratebeyondmaxdays), "New intratebeyondmaxdays : " & intratebeyondmaxdays, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If DecimalMinIntChqPur <> minintchqpur Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "minintchqpur", CStr(DecimalMinIntChqPur), "Old minintchqpur : " & CStr(DecimalMinIntChqPur), CStr(minintchqpur), "New minintchqpur : " & minintchqpur, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)

            If IntPostagePattern <> defpostagepattern Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "defpostagepattern", CStr(IntPostagePattern), "Old defpostagepattern : " & CStr(IntPostagePattern), CStr(defpostagepattern), "New defpostagepattern : " & defpostagepattern, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If IntContinuationPattern <> defchargespattern Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "defchargespattern", CStr(IntContinuationPattern), "Old defchargespattern : " & CStr(IntContinuationPattern), CStr(defchargespattern), "New defchargespattern : " & defchargespattern, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If DecimalChargePerReminder <> chargeperreminder Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "chargeperreminder", CStr(DecimalChargePerReminder), "Old chargeperreminder : " & CStr(DecimalChargePerReminder), CStr(chargeperreminder), "New chargeperreminder : " & chargeperreminder, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)

            If intChequeReturnPattern <> defchqreturnpattern Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "defchqreturnpattern", CStr(intChequeReturnPattern), "Old defchqreturnpattern : " & CStr(intChequeReturnPattern), CStr(defchqreturnpattern), "New defchqreturnpattern : " & defchqreturnpattern, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If DDAuthoIssueSchdNo <> SelfBrAdvSubTrfCode Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "SelfBrAdvSubTrfCode", DDAuthoIssueSchdNo, "Old SelfBrAdvSubTrfCode : " & DDAuthoIssueSchdNo, SelfBrAdvSubTrfCode, "New SelfBrAdvSubTrfCode : " & SelfBrAdvSubTrfCode, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If strSelfBrDDIssueSchdNo <> SelfBrDDIssueSchdNo Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "SelfBrDDIssueSchdNo", strSelfBrDDIssueSchdNo, "Old SelfBrDDIssueSchdNo : " & strSelfBrDDIssueSchdNo, SelfBrDDIssueSchdNo, "New SelfBrDDIssueSchdNo : " & SelfBrDDIssueSchdNo, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If DDAuthoRepresentSchdNo <> SelfBrAdvSchdNo Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "SelfBrAdvSchdNo", DDAuthoRepresentSchdNo, "Old SelfBrAdvSchdNo : " & DDAuthoRepresentSchdNo, SelfBrAdvSchdNo, "New SelfBrAdvSchdNo : " & SelfBrAdvSchdNo, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If DDAuthoIssueTrfCode <> SelfBrDDIssueSubTrfCode Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "SelfBrDDIssueSubTrfCode", DDAuthoIssueTrfCode, "Old SelfBrDDIssueSubTrfCode : " & DDAuthoIssueTrfCode, SelfBrDDIssueSubTrfCode, "New SelfBrDDIssueSubTrfCode : " & SelfBrDDIssueSubTrfCode, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If strPartyNature <> PartyNature Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "PartyNature", strPartyNature, "Old PartyNature : " & strPartyNature, PartyNature, "New PartyNature : " & PartyNature, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If intDDAuthoSign1 <> DDAuthoSign1 Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "DDAuthoSign1", CStr(intDDAuthoSign1), "Old DDAuthoSign1 : " & CStr(intDDAuthoSign1), CStr(DDAuthoSign1), "New DDAuthoSign1 : " & DDAuthoSign1, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)
            If intDDAuthoSign2 <> DDAuthoSign2 Then bDataChanged = True : mModifiedData.AddChanges(BranchCode, iBatchID, "BillsControlBranch", "DDAuthoSign2", CStr(intDDAuthoSign2), "Old DDAuthoSign2 : " & CStr(intDDAuthoSign2), CStr(DDAuthoSign2), "New DDAuthoSign2 : " & DDAuthoSign2, Code, 0, WorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lReferenceNo, 0, Val(lCorrectionFinYear), Nothing)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Takes the next number from the ChangeHistoryBatchID running-number series. Each call
    ''' consumes one value, and failures are rethrown under the name "GetCorrectionBatchId".
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim lRunningNum As bRunningNumbers
        lRunningNum = New bRunningNumbers
        Try
            Return lRunningNum.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
        End Try
    End Function
End Class
