' Holds one rate change approval record in private fields exposed as properties, and hands all
' database work to a dRateApproval object that each method creates for itself. GetRecord loads a
' DataTable into dtMain and, when it has rows, copies row 0 into the fields through
' FillProperties. InsertUpdateRecord goes the other way: FillRs writes the fields into a row of
' dtMain, and the whole table goes to the data layer. dtMain is the state these methods share, so
' an update needs an earlier successful GetRecord. The other public functions pass their arguments
' straight through and return the data layer's result unchanged.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bRateApproval
    Inherits BusinessCommon

    Private Const TableName As String = "FRateApproval"
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block of the class.
    ''' </summary>
    Private Const gModuleName As String = "Rate Change Approval"

    ''' <summary>
    ''' Starts as a table with no columns and no rows. GetRecord replaces it with the data layer's
    ''' table. FillRs writes by column name, so dtMain needs those columns, for example from an
    ''' earlier GetRecord, before InsertUpdateRecord can fill a row.
    ''' </summary>
    Private dtMain As DataTable = New DataTable

    ''' <summary>
    ''' Read and written through the AutBeneficiaryCodeoId property. FillProperties and FillRs map
    ''' it to the BeneficiaryCode column.
    ''' </summary>
    Private _BeneficiaryCode As Integer
    Private _AutoId As Integer
    ''' <summary>
    ''' Typed Object because FillProperties stores either the row's value or "" when the column is
    ''' DBNull. FillRs turns "" (or Nothing) back into DBNull. OprRunDate and SupRunDate follow the
    ''' same rule.
    ''' </summary>
    Private _TrnDate As Object
    Private _AcNo As Double
    Private _PartyName As String
    Private _RecCurrency As String
    Private _PayCurrency As String
    Private _Amount As Double
    Private _CurrRate As Double
    Private _CurrBuyingRate As Double
    Private _CurrSellingRate As Double
    Private _SuggestedBuyingRate As Double
    Private _SuggestedSellingRate As Double
    Private _SuggestRate As Double
    Private _ApprovRate As Double
    Private _ApproveBuyingRate As Double
    Private _ApproveSellingRate As Double
    Private _Remarks As String
    Private _AuthRemarks As String
    ''' <summary>
    ''' For Status and the other Integer fields, 0 is both the default FillProperties gives for a
    ''' non-numeric or null column and the value FillRs writes as DBNull.
    ''' </summary>
    Private _Status As Integer
    Private _AuthoInd As Integer
    Private _OprUserId As Integer
    Private _OprRunDate As Object
    Private _TerminalId As Integer
    Private _SupUserID As Integer
    Private _SupRunDate As Object
    Private _AuthoTerminalId As Integer

    Public pErrorMessage As String

    ''' <summary>
    ''' Exposes _BeneficiaryCode under this name; no other property reads or writes that field.
    ''' </summary>
    Public Property AutBeneficiaryCodeoId() As Integer
        Get
            AutBeneficiaryCodeoId = _BeneficiaryCode
        End Get
        Set(ByVal Value As Integer)
            _BeneficiaryCode = Value
        End Set
    End Property
    Public Property AutoId() As Integer
        Get
            AutoId = _AutoId
        End Get
        Set(ByVal Value As Integer)
            _AutoId = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = _TrnDate
        End Get
        Set(ByVal Value As Object)
            _TrnDate = Value
        End Set
    End Property

    Public Property AcNo() As Double
        Get
            AcNo = _AcNo
        End Get
        Set(ByVal Value As Double)
            _AcNo = Value
        End Set
    End Property

    Public Property PartyName() As String
        Get
            PartyName = _PartyName
        End Get
        Set(ByVal Value As String)
            _PartyName = Value
        End Set
    End Property

    Public Property RecCurrency() As String
        Get
            RecCurrency = _RecCurrency
        End Get
        Set(ByVal Value As String)
            _RecCurrency = Value
        End Set
    End Property

    Public Property PayCurrency() As String
        Get
            PayCurrency = _PayCurrency
        End Get
        Set(ByVal Value As String)
            _PayCurrency = Value
        End Set
    End Property

    Public Property Amount() As Double
        Get
            Amount = _Amount
        End Get
        Set(ByVal Value As Double)
            _Amount = Value
        End Set
    End Property

    Public Property CurrRate() As Double
        Get
            CurrRate = _CurrRate
        End Get
        Set(ByVal Value As Double)
            _CurrRate = Value
        End Set
    End Property
    Public Property CurrBuyingRate() As Double
        Get
            CurrBuyingRate = _CurrBuyingRate
        End Get
        Set(ByVal Value As Double)
            _CurrBuyingRate = Value
        End Set
    End Property
    Public Property CurrSellingRate() As Double
        Get
            CurrSellingRate = _CurrSellingRate
        End Get
        Set(ByVal Value As Double)
            _CurrSellingRate = Value
        End Set
    End Property
    Public Property SuggestedBuyingRate() As Double
        Get
            SuggestedBuyingRate = _SuggestedBuyingRate
        End Get
        Set(ByVal Value As Double)
            _SuggestedBuyingRate = Value
        End Set
    End Property
    Public Property SuggestRate() As Double
        Get
            SuggestRate = _SuggestRate
        End Get
        Set(ByVal Value As Double)
            _SuggestRate = Value
        End Set
    End Property

    Public Property SuggestedSellingRate() As Double
        Get
            SuggestedSellingRate = _SuggestedSellingRate
        End Get
        Set(ByVal Value As Double)
            _SuggestedSellingRate = Value
        End Set
    End Property
    Public Property ApprovRate() As Double
        Get
            ApprovRate = _ApprovRate
        End Get
        Set(ByVal Value As Double)
            _ApprovRate = Value
        End Set
    End Property
    Public Property ApproveBuyingRate() As Double
        Get
            ApproveBuyingRate = _ApproveBuyingRate
        End Get
        Set(ByVal Value As Double)
            _ApproveBuyingRate = Value
        End Set
    End Property
    Public Property ApproveSellingRate() As Double
        Get
            ApproveSellingRate = _ApproveSellingRate
        End Get
        Set(ByVal Value As Double)
            _ApproveSellingRate = Value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Remarks = _Remarks
        End Get
        Set(ByVal Value As String)
            _Remarks = Value
        End Set
    End Property

    Public Property AuthRemarks() As String
        Get
            AuthRemarks = _AuthRemarks
        End Get
        Set(ByVal Value As String)
            _AuthRemarks = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Status = _Status
        End Get
        Set(ByVal Value As Integer)
            _Status = Value
        End Set
    End Property
    Public Property AuthoInd() As Integer
        Get
            AuthoInd = _AuthoInd
        End Get
        Set(ByVal Value As Integer)
            _AuthoInd = Value
        End Set
    End Property
    Public Property OprUserId() As Integer
        Get
            OprUserId = _OprUserId
        End Get
        Set(ByVal Value As Integer)
            _OprUserId = Value
        End Set
    End Property
    Public Property OprRunDate() As Object
        Get
            OprRunDate = _OprRunDate
        End Get
        Set(ByVal Value As Object)
            _OprRunDate = Value
        End Set
    End Property
    Public Property TerminalId() As Integer
        Get
            TerminalId = _TerminalId
        End Get
        Set(ByVal Value As Integer)
            _TerminalId = Value
        End Set
    End Property
    Public Property SupUserID() As Integer
        Get
            SupUserID = _SupUserID
        End Get
        Set(ByVal Value As Integer)
            _SupUserID = Value
        End Set
    End Property
    Public Property SupRunDate() As Object
        Get
            SupRunDate = _SupRunDate
        End Get
        Set(ByVal Value As Object)
            _SupRunDate = Value
        End Set
    End Property
    Public Property AuthoTerminalId() As Integer
        Get
            AuthoTerminalId = _AuthoTerminalId
        End Get
        Set(ByVal Value As Integer)
            _AuthoTerminalId = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes every argument, in the same order, to the data layer's method of the same name and
    ''' returns its Integer. It does not read or change this object's fields or dtMain. The
    ''' passport, national id, email and branch arguments are not kept anywhere in this class, so
    ''' they exist only in this call.
    ''' </summary>
    Public Function GenerateRateChangeRequest(ByVal pWorkingDate As Date, ByVal pCBSAcNo As Long, ByVal pPartyName As String, ByVal pRecCurrency As String, ByVal pPayCurrency As String, ByVal pAmount As Double, _
                                              ByVal pCurrRate As Double, ByVal pSuggestedBuyingRate As Double, ByVal pSuggestedSellingRate As Double, ByVal pRemarks As String, ByVal pOprUserId As Integer, _
                                              ByVal pTerminalId As Integer, ByVal pPassportNo As String, ByVal pPassIssueDate As Object, ByVal pPassExpDate As Object, ByVal pIssuePlace As String, _
                                              ByVal pNationalId As String, ByVal pBeneficiaryCode As Integer, ByVal pBranchCode As Integer, ByVal pSuggestRate As Double, ByVal pEmail As String, ByVal pBuyingRate As Double, ByVal pSellingRate As Double) As Integer
        Dim lReturn As Integer
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            ' The argument order must match the data layer's signature exactly. Many of these
            ' parameters share the Double or String type, so swapping two of them would still
            ' compile and silently store values in the wrong place.
            lReturn = obj.GenerateRateChangeRequest(pWorkingDate, pCBSAcNo, pPartyName, pRecCurrency, pPayCurrency, pAmount, _
                                                    pCurrRate, pSuggestedBuyingRate, pSuggestedSellingRate, pRemarks, pOprUserId, pTerminalId, pPassportNo, pPassIssueDate, pPassExpDate, pIssuePlace, pNationalId, pBeneficiaryCode, pBranchCode, pSuggestRate, pEmail, pBuyingRate, pSellingRate)

            Return lReturn
        Catch ex As Exception
            ' Every wrapper rethrows whatever LANVOVEXError builds from the exception, the method
            ' name and gModuleName, so callers see one error shape per method.
            Throw LANVOVEXError(ex, "GenerateRateChangeRequest", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the approval to the data layer and returns its Boolean. The supervisor id arrives
    ''' as a String here, while the _SupUserID field is an Integer. The approved rates and remarks
    ''' are not copied into the fields, so a caller who needs them on this object must call
    ''' GetRecord again.
    ''' </summary>
    Public Function ApproveRateChangeRequest(ByVal pAutoId As Integer, ByVal pAuthoInd As Integer, ByVal pApprovRate As Double, ByVal pApproveBuyingRate As Double, ByVal pApproveSellingRate As Double, ByVal pSupUserID As String, ByVal pSupRunDate As Date, ByVal pAuthoTerminalId As Integer, ByVal pAuthoRemarks As String) As Boolean
        Dim lReturn As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            lReturn = obj.ApproveRateChangeRequest(pAutoId, pAuthoInd, pApprovRate, pApproveBuyingRate, pApproveSellingRate, pSupUserID, pSupRunDate, pAuthoTerminalId, pAuthoRemarks)

            Return lReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApproveRateChangeRequest", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Takes the operator id as a String and returns the data layer's table as is, which may be
    ''' Nothing or empty.
    ''' </summary>
    Public Function GetRateApproveReqStatus(ByVal pOprUserId As String) As DataTable
        Dim dtReturn As DataTable
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            dtReturn = obj.GetRateApproveReqStatus(pOprUserId)

            Return dtReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateApproveReqStatus", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Only Rows(0) is read, so the caller must make sure dtMain has at least one row.
    ''' GetRecord does that before calling here. A missing column makes the indexer throw, which
    ''' is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        ' The ex declared here is the variable reused by the Catch ex clause below.
        Dim dt As DataTable, ex As Exception
        Try
            dt = dtMain
            ' IsNumeric is false for DBNull and for text that cannot be read as a number, so both
            ' cases give 0. IIf returns Object, so the assignment relies on implicit conversion to
            ' the field's type, and a non-integer value in an Integer field is rounded. IIf
            ' evaluates both branches, so the column is always read, even when the default is
            ' chosen.
            _BeneficiaryCode = IIf(Not IsNumeric(dt.Rows(0)("BeneficiaryCode")), 0, dt.Rows(0)("BeneficiaryCode"))
            _AutoId = IIf(Not IsNumeric(dt.Rows(0)("AutoId")), 0, dt.Rows(0)("AutoId"))
            ' Date and text columns are checked only for DBNull and default to "". A non-null
            ' value is kept as it is, so TrnDate holds whatever type the column returns.
            _TrnDate = IIf(IsDBNull(dt.Rows(0)("TrnDate")) = True, "", dt.Rows(0)("TrnDate"))
            _AcNo = IIf(Not IsNumeric(dt.Rows(0)("AcNo")), 0, dt.Rows(0)("AcNo"))
            _PartyName = IIf(IsDBNull(dt.Rows(0)("PartyName")) = True, "", dt.Rows(0)("PartyName"))
            _RecCurrency = IIf(IsDBNull(dt.Rows(0)("RecCurrency")) = True, "", dt.Rows(0)("RecCurrency"))
            _PayCurrency = IIf(IsDBNull(dt.Rows(0)("PayCurrency")) = True, "", dt.Rows(0)("PayCurrency"))
            _Amount = IIf(Not IsNumeric(dt.Rows(0)("Amount")), 0, dt.Rows(0)("Amount"))
            _CurrRate = IIf(Not IsNumeric(dt.Rows(0)("CurrRate")), 0, dt.Rows(0)("CurrRate"))
            _CurrBuyingRate = IIf(Not IsNumeric(dt.Rows(0)("CurrBuyingRate")), 0, dt.Rows(0)("CurrBuyingRate"))
            _CurrSellingRate = IIf(Not IsNumeric(dt.Rows(0)("CurrSellingRate")), 0, dt.Rows(0)("CurrSellingRate"))
            _SuggestRate = IIf(Not IsNumeric(dt.Rows(0)("SuggestRate")), 0, dt.Rows(0)("SuggestRate"))
            _SuggestedBuyingRate = IIf(Not IsNumeric(dt.Rows(0)("SuggestedBuyingRate")), 0, dt.Rows(0)("SuggestedBuyingRate"))
            _SuggestedSellingRate = IIf(Not IsNumeric(dt.Rows(0)("SuggestedSellingRate")), 0, dt.Rows(0)("SuggestedSellingRate"))
            _ApprovRate = IIf(Not IsNumeric(dt.Rows(0)("ApprovRate")), 0, dt.Rows(0)("ApprovRate"))
            _ApproveBuyingRate = IIf(Not IsNumeric(dt.Rows(0)("ApproveBuyingRate")), 0, dt.Rows(0)("ApproveBuyingRate"))
            _ApproveSellingRate = IIf(Not IsNumeric(dt.Rows(0)("ApproveSellingRate")), 0, dt.Rows(0)("ApproveSellingRate"))
            _Remarks = IIf(IsDBNull(dt.Rows(0)("Remarks")) = True, "", dt.Rows(0)("Remarks"))
            _AuthRemarks = IIf(IsDBNull(dt.Rows(0)("AuthRemarks")) = True, "", dt.Rows(0)("AuthRemarks"))
            ' Status and AuthoInd come back as 0 when null. FillRs then writes 0 back as DBNull,
            ' so a null column survives a load-and-save round trip, but a stored 0 is saved as
            ' null.
            _Status = IIf(Not IsNumeric(dt.Rows(0)("Status")), 0, dt.Rows(0)("Status"))
            _AuthoInd = IIf(Not IsNumeric(dt.Rows(0)("AuthoInd")), 0, dt.Rows(0)("AuthoInd"))
            _OprUserId = IIf(Not IsNumeric(dt.Rows(0)("OprUserId")), 0, dt.Rows(0)("OprUserId"))
            _OprRunDate = IIf(IsDBNull(dt.Rows(0)("OprRunDate")) = True, "", dt.Rows(0)("OprRunDate"))
            _TerminalId = IIf(Not IsNumeric(dt.Rows(0)("TerminalId")), 0, dt.Rows(0)("TerminalId"))
            _SupUserID = IIf(Not IsNumeric(dt.Rows(0)("SupUserID")), 0, dt.Rows(0)("SupUserID"))
            _SupRunDate = IIf(IsDBNull(dt.Rows(0)("SupRunDate")) = True, "", dt.Rows(0)("SupRunDate"))
            _AuthoTerminalId = IIf(Not IsNumeric(dt.Rows(0)("AuthoTerminalId")), 0, dt.Rows(0)("AuthoTerminalId"))

            dt = Nothing
        Catch ex
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Maps each field back to its column and turns each field's empty value into DBNull: 0 for
    ''' Integer and Double fields, "" for String fields, and an empty string form for Object fields.
    ''' The row is changed in place, and the ByRef parameter is never reassigned.
    ''' </summary>
    Private Sub FillRs(ByRef dr As DataRow)

        Try
            dr("BeneficiaryCode") = IIf(_BeneficiaryCode = 0, DBNull.Value, _BeneficiaryCode)
            dr("AutoId") = IIf(_AutoId = 0, DBNull.Value, _AutoId)
            ' Convert.ToString gives "" for both Nothing and "", so an unset date and the default
            ' from FillProperties both become DBNull. A real Date gives a non-empty string and is
            ' stored as its original value.
            dr("TrnDate") = IIf(Convert.ToString(_TrnDate) = "", DBNull.Value, _TrnDate)
            ' For a Double, Nothing means 0, so this is the same test as comparing with zero. For
            ' example, an Amount of 0.0 is written as DBNull, not 0.
            dr("AcNo") = IIf(_AcNo = Nothing, DBNull.Value, _AcNo)
            ' VB string equality treats Nothing as equal to "", so a String field that was never
            ' set is also written as DBNull.
            dr("PartyName") = IIf(_PartyName = "", DBNull.Value, _PartyName)
            dr("RecCurrency") = IIf(_RecCurrency = "", DBNull.Value, _RecCurrency)
            dr("PayCurrency") = IIf(_PayCurrency = "", DBNull.Value, _PayCurrency)
            dr("Amount") = IIf(_Amount = Nothing, DBNull.Value, _Amount)
            dr("CurrRate") = IIf(_CurrRate = Nothing, DBNull.Value, _CurrRate)
            dr("CurrBuyingRate") = IIf(_CurrBuyingRate = Nothing, DBNull.Value, _CurrBuyingRate)
            dr("CurrSellingRate") = IIf(_CurrSellingRate = Nothing, DBNull.Value, _CurrSellingRate)
            dr("SuggestRate") = IIf(_SuggestRate = Nothing, DBNull.Value, _SuggestRate)
            dr("SuggestedBuyingRate") = IIf(_SuggestedBuyingRate = Nothing, DBNull.Value, _SuggestedBuyingRate)
            dr("SuggestedSellingRate") = IIf(_SuggestedSellingRate = Nothing, DBNull.Value, _SuggestedSellingRate)
            dr("ApprovRate") = IIf(_ApprovRate = Nothing, DBNull.Value, _ApprovRate)
            dr("ApproveBuyingRate") = IIf(_ApproveBuyingRate = Nothing, DBNull.Value, _ApproveBuyingRate)
            dr("ApproveSellingRate") = IIf(_ApproveSellingRate = Nothing, DBNull.Value, _ApproveSellingRate)
            dr("Remarks") = IIf(_Remarks = "", DBNull.Value, _Remarks)
            dr("AuthRemarks") = IIf(_AuthRemarks = "", DBNull.Value, _AuthRemarks)
            dr("Status") = IIf(_Status = 0, DBNull.Value, _Status)
            dr("AuthoInd") = IIf(_AuthoInd = 0, DBNull.Value, _AuthoInd)
            dr("OprUserId") = IIf(_OprUserId = 0, DBNull.Value, _OprUserId)
            dr("OprRunDate") = IIf(Convert.ToString(_OprRunDate) = "", DBNull.Value, _OprRunDate)
            dr("TerminalId") = IIf(_TerminalId = 0, DBNull.Value, _TerminalId)
            dr("SupUserID") = IIf(_SupUserID = 0, DBNull.Value, _SupUserID)
            dr("SupRunDate") = IIf(Convert.ToString(_SupRunDate) = "", DBNull.Value, _SupRunDate)
            dr("AuthoTerminalId") = IIf(_AuthoTerminalId = 0, DBNull.Value, _AuthoTerminalId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Any UpdateMode other than Insert overwrites Rows(0) instead of adding a row. The return
    ''' value is whatever the data layer reports for the whole table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum, ByVal pModuleId As Integer, Optional ByVal m_refno1 As String = "") As Boolean
        Dim dr As DataRow
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            dr = Nothing
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = dtMain.NewRow()
            Else
                ' Needs dtMain to have at least one row, as left by a GetRecord that returned
                ' True. If GetRecord returned False on an empty table, this indexer throws, and
                ' the error is rethrown through LANVOVEXError.
                dr = dtMain.Rows.Item(0)
            End If

            FillRs(dr)

            ' The new row is added only after FillRs succeeds, so a failure while filling leaves
            ' no half-written row in dtMain.
            If UpdateMode = DataUpdateEnum.Insert Then
                dtMain.Rows.Add(dr)
            End If

            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            ' The whole dtMain is passed, not just the new or changed row, so rows already loaded
            ' by GetRecord go to the data layer as well.
            InsertUpdateRecord = obj.InsertUpdateRecord(dtMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the id and the optional query text through. It returns True only when the table is
    ''' not Nothing and has at least one row, and only then are the fields refilled.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As Boolean
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            ' dtMain is replaced before the row check. After a False result it may be Nothing or
            ' empty, while the fields still hold the previous record. An update then fails at
            ' Rows(0), and an insert fails when FillRs writes to missing columns.
            dtMain = obj.GetRecord(pAuto, sQuery)
            If Not dtMain Is Nothing Then
                If dtMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                Else
                    GetRecord = False
                End If
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The optional pSpr defaults to 0 and is forwarded unchanged. The table comes back exactly as
    ''' the data layer returns it.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim lReturn As DataTable
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            lReturn = obj.GetListForAuthorisation(pTrnDate, pBranchCode, pSpr)

            Return lReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's Integer for the given AutoId without loading the record into this
    ''' object.
    ''' </summary>
    Public Function GetOperatorId(ByVal pAutoId As Integer) As Integer
        Dim lReturn As Integer
        Dim obj As Solroza.Banking.CBS.CBSData.dRateApproval = New Solroza.Banking.CBS.CBSData.dRateApproval
        Try
            obj = New Solroza.Banking.CBS.CBSData.dRateApproval
            lReturn = obj.GetOperatorId(pAutoId)

            Return lReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOperatorId", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
End Class
