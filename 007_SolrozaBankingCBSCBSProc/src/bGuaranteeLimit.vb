' Loads, checks, saves, authorises and rejects one guarantee limit record for an account, and
' prices guarantee charges. GetRecord pulls a row from the data layer into rsMain and
' FillProperties copies it into the properties. InsertUpdateRecord goes the other way through
' FillRs and, for qualifying saves, adds the limit to the customer credit line's used non-fund
' amount. IsValid checks the limit against that credit line's free amount and, except for
' cooperative banks, against available security drawing power. Pass and Reject reload the record
' and stamp the supervisor, and Reject takes the limit back off the credit line or the security
' line.
Option Strict Off
Option Explicit On

Imports System.Math
Imports Solroza.Banking.CBS.CBSData 
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSConstant
Public Class bGuaranteeLimit : Inherits BusinessCommon : Implements IDisposable

    ''' <summary>
    ''' Set by the first Dispose call, so later calls skip the cleanup.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name, so every exception rethrown by this class is
    ''' tagged with where it came from.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGuaranteeLimit"

    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Held as a Double here; GetRecord converts it with CLng before the lookup.
    ''' </summary>
    Private mvarAcNo As Double
    Private mvarLimitNo As Short
    Private mvarGuaranteeLineNo As Short
    Private mvarAllowFavourChange As Short
    Private mvarFavouring As String
    Private mvarDetails As String
    Private mvarLimit As Decimal
    Private mvarusedlimit As Decimal
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value for a null column; FillProperties stores DBNull
    ''' here and FillRs passes it through IsDateNull.
    ''' </summary>
    Private mvarLimitSanctionDate As Object
    Private mvarLimitExpiryDate As Object
    Private mvarTotalGntIssued As Short
    Private mvarSanctionedBy As Short
    Private mvarLimitNature As Short
    Private mvarSecurityLine As Short
    Private mvarCounterGntBy As String
    Private mvarCounterGntDetails As String
    Private mvarGivenBy As Short
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private blnPassRejInd As Boolean
    ''' <summary>
    ''' IsValid and InsertUpdateRecord append each message followed by "|", while Pass and Reject
    ''' overwrite it with one message, so after Pass or Reject only their last message remains.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; all of
    ''' them read or write only row 0, so it must hold at least one row before FillProperties or
    ''' FillRs runs, or Rows(0) throws.
    ''' </summary>
    Private rsMain As New DataTable

    ''' <summary>
    ''' Also decides which update mode charges the credit line in InsertUpdateRecord, and sends
    ''' Reject down the security adjustment path instead of the credit line path.
    ''' </summary>
    Public IsEntryFromNewAcOpen As Boolean '-- Set when This call is triggered from funtion CreateNewAccount in bAddOrRenewAc.

    ''' <summary>
    ''' True only while Pass is inside its InsertUpdateRecord call; it is what lets an Update save
    ''' add the limit to the credit line.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean

    ''' <summary>
    ''' Loaded and saved like the other columns; FillRs writes a zero in any of these three as NULL.
    ''' </summary>
    Private mvarSharedWithLc As Byte
    Private mvarLCLimitAmt As Decimal
    Private mvarLCUsedLimitAmt As Decimal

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

    Public Property LimitNo() As Short
        Get
            LimitNo = mvarLimitNo
        End Get
        Set(ByVal Value As Short)
            mvarLimitNo = Value
        End Set
    End Property

    Public Property GuaranteeLineNo() As Short
        Get
            GuaranteeLineNo = mvarGuaranteeLineNo
        End Get
        Set(ByVal Value As Short)
            mvarGuaranteeLineNo = Value
        End Set
    End Property

    Public Property AllowFavourChange() As Short
        Get
            AllowFavourChange = mvarAllowFavourChange
        End Get
        Set(ByVal Value As Short)
            mvarAllowFavourChange = Value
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

    Public Property Details() As String
        Get
            Details = mvarDetails
        End Get
        Set(ByVal Value As String)
            mvarDetails = Value
        End Set
    End Property

    ''' <summary>
    ''' The amount moved on the credit line: added to UsedNonFundAmt on a qualifying save,
    ''' subtracted on Reject, and compared with free credit line and security amounts in IsValid.
    ''' </summary>
    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarLimit = Value
        End Set
    End Property

    Public Property usedlimit() As Decimal
        Get
            usedlimit = mvarusedlimit
        End Get
        Set(ByVal Value As Decimal)
            mvarusedlimit = Value
        End Set
    End Property

    Public Property LimitSanctionDate() As Object
        Get
            LimitSanctionDate = mvarLimitSanctionDate
        End Get
        Set(ByVal Value As Object)
            mvarLimitSanctionDate = Value
        End Set
    End Property

    Public Property LimitExpiryDate() As Object
        Get
            LimitExpiryDate = mvarLimitExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarLimitExpiryDate = Value
        End Set
    End Property

    Public Property TotalGntIssued() As Short
        Get
            TotalGntIssued = mvarTotalGntIssued
        End Get
        Set(ByVal Value As Short)
            mvarTotalGntIssued = Value
        End Set
    End Property

    Public Property SanctionedBy() As Short
        Get
            SanctionedBy = mvarSanctionedBy
        End Get
        Set(ByVal Value As Short)
            mvarSanctionedBy = Value
        End Set
    End Property

    Public Property LimitNature() As Short
        Get
            LimitNature = mvarLimitNature
        End Get
        Set(ByVal Value As Short)
            mvarLimitNature = Value
        End Set
    End Property

    Public Property SecurityLine() As Short
        Get
            SecurityLine = mvarSecurityLine
        End Get
        Set(ByVal Value As Short)
            mvarSecurityLine = Value
        End Set
    End Property

    Public Property CounterGntBy() As String
        Get
            CounterGntBy = mvarCounterGntBy
        End Get
        Set(ByVal Value As String)
            mvarCounterGntBy = Value
        End Set
    End Property

    Public Property CounterGntDetails() As String
        Get
            CounterGntDetails = mvarCounterGntDetails
        End Get
        Set(ByVal Value As String)
            mvarCounterGntDetails = Value
        End Set
    End Property

    Public Property GivenBy() As Short
        Get
            GivenBy = mvarGivenBy
        End Get
        Set(ByVal Value As Short)
            mvarGivenBy = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Backs the "Operator" column; Pass compares it with the supervisor so one user cannot both
    ''' enter and approve a limit.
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

    Public Property SharedWithLc() As Byte
        Get
            SharedWithLc = mvarSharedWithLc
        End Get
        Set(ByVal value As Byte)
            mvarSharedWithLc = value
        End Set
    End Property

    Public Property LCLimitAmt() As Decimal
        Get
            LCLimitAmt = mvarLCLimitAmt
        End Get
        Set(ByVal value As Decimal)
            mvarLCLimitAmt = value
        End Set
    End Property

    Public Property LCUsedLimitAmt() As Decimal
        Get
            LCUsedLimitAmt = mvarLCUsedLimitAmt
        End Get
        Set(ByVal value As Decimal)
            mvarLCUsedLimitAmt = value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numeric columns become 0, null text becomes
    ''' "" and null dates stay DBNull. With Option Strict Off, the Object from IIf is converted
    ''' implicitly to each property's type, so a value that does not fit, or an empty table, throws
    ''' and is wrapped by LANVOVEXError. For example, a null Limit column loads as 0.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                LimitNo = IIf(IsDBNull(.Rows(0).Item("LimitNo")), 0, .Rows(0).Item("LimitNo"))
                GuaranteeLineNo = IIf(IsDBNull(.Rows(0).Item("GuaranteeLineNo")), 0, .Rows(0).Item("GuaranteeLineNo"))
                AllowFavourChange = IIf(IsDBNull(.Rows(0).Item("AllowFavourChange")), 0, .Rows(0).Item("AllowFavourChange"))
                Favouring = IIf(IsDBNull(.Rows(0).Item("Favouring")), "", .Rows(0).Item("Favouring"))
                Details = IIf(IsDBNull(.Rows(0).Item("Details")), "", .Rows(0).Item("Details"))
                Limit = IIf(IsDBNull(.Rows(0).Item("Limit")), 0, .Rows(0).Item("Limit"))
                usedlimit = IIf(IsDBNull(.Rows(0).Item("UsedLimit")), 0, .Rows(0).Item("UsedLimit"))
                LimitSanctionDate = IIf(IsDBNull(.Rows(0).Item("LimitSanctionDate")), DBNull.Value, .Rows(0).Item("LimitSanctionDate"))
                LimitExpiryDate = IIf(IsDBNull(.Rows(0).Item("LimitExpiryDate")), DBNull.Value, .Rows(0).Item("LimitExpiryDate"))
                TotalGntIssued = IIf(IsDBNull(.Rows(0).Item("TotalGntIssued")), 0, .Rows(0).Item("TotalGntIssued"))
                SanctionedBy = IIf(IsDBNull(.Rows(0).Item("SanctionedBy")), 0, .Rows(0).Item("SanctionedBy"))
                LimitNature = IIf(IsDBNull(.Rows(0).Item("LimitNature")), 0, .Rows(0).Item("LimitNature"))
                SecurityLine = IIf(IsDBNull(.Rows(0).Item("SecurityLine")), 0, .Rows(0).Item("SecurityLine"))
                CounterGntBy = IIf(IsDBNull(.Rows(0).Item("CounterGntBy")), "", .Rows(0).Item("CounterGntBy"))
                CounterGntDetails = IIf(IsDBNull(.Rows(0).Item("CounterGntDetails")), "", .Rows(0).Item("CounterGntDetails"))
                GivenBy = IIf(IsDBNull(.Rows(0).Item("GivenBy")), 0, .Rows(0).Item("GivenBy"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                SharedWithLc = IIf(IsDBNull(.Rows(0).Item("SharedWithLc")), 0, .Rows(0).Item("SharedWithLc"))
                LCLimitAmt = IIf(IsDBNull(.Rows(0).Item("LCLimitAmt")), 0, .Rows(0).Item("LCLimitAmt"))
                LCUsedLimitAmt = IIf(IsDBNull(.Rows(0).Item("LCUsedLimitAmt")), 0, .Rows(0).Item("LCUsedLimitAmt"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties, writing into row 0: every zero number and empty string becomes
    ''' DBNull, except Acno, LimitNo and Authorised, which are written as they are. So Authorised 0
    ''' is stored as 0, but Status 0 is stored as NULL, and a later FillProperties turns those NULLs
    ''' back into 0 or "".
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, System.DBNull.Value, Me.BranchCode)
                .Rows(0).Item("Acno") = Me.AcNo
                .Rows(0).Item("LimitNo") = Me.LimitNo
                .Rows(0).Item("GuaranteeLineNo") = IIf(Me.GuaranteeLineNo = 0, System.DBNull.Value, Me.GuaranteeLineNo)
                .Rows(0).Item("AllowFavourChange") = IIf(Me.AllowFavourChange = 0, System.DBNull.Value, Me.AllowFavourChange)
                .Rows(0).Item("Favouring") = IIf(Me.Favouring = "", System.DBNull.Value, Me.Favouring)
                .Rows(0).Item("Details") = IIf(Me.Details = "", System.DBNull.Value, Me.Details)
                .Rows(0).Item("Limit") = IIf(Me.Limit = 0, System.DBNull.Value, Me.Limit)
                .Rows(0).Item("UsedLimit") = IIf(Me.usedlimit = 0, System.DBNull.Value, Me.usedlimit)
                ' IsDateNull chooses between the date and DBNull, so a date property still holding
                ' DBNull ends up as DBNull in the row.
                .Rows(0).Item("LimitSanctionDate") = IIf(Not IsDateNull(Me.LimitSanctionDate), Me.LimitSanctionDate, System.DBNull.Value)
                .Rows(0).Item("LimitExpiryDate") = IIf(Not IsDateNull(Me.LimitExpiryDate), Me.LimitExpiryDate, System.DBNull.Value)
                .Rows(0).Item("TotalGntIssued") = IIf(Me.TotalGntIssued = 0, System.DBNull.Value, Me.TotalGntIssued)
                .Rows(0).Item("SanctionedBy") = IIf(Me.SanctionedBy = 0, System.DBNull.Value, Me.SanctionedBy)
                .Rows(0).Item("LimitNature") = IIf(Me.LimitNature = 0, System.DBNull.Value, Me.LimitNature)
                .Rows(0).Item("SecurityLine") = IIf(Me.SecurityLine = 0, System.DBNull.Value, Me.SecurityLine)
                .Rows(0).Item("CounterGntBy") = IIf(Me.CounterGntBy = "", System.DBNull.Value, Me.CounterGntBy)
                .Rows(0).Item("CounterGntDetails") = IIf(Me.CounterGntDetails = "", System.DBNull.Value, Me.CounterGntDetails)
                .Rows(0).Item("GivenBy") = IIf(Me.GivenBy = 0, System.DBNull.Value, Me.GivenBy)

                .Rows(0).Item("Status") = IIf(Me.Status = 0, System.DBNull.Value, Me.Status)
                .Rows(0).Item("Authorised") = Me.Authorised
                .Rows(0).Item("Operator") = IIf(Me.Operator_Renamed = 0, System.DBNull.Value, Me.Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Me.Supervisor = 0, System.DBNull.Value, Me.Supervisor)
                .Rows(0).Item("SharedWithLc") = IIf(Me.SharedWithLc = 0, System.DBNull.Value, Me.SharedWithLc)
                .Rows(0).Item("LCLimitAmt") = IIf(Me.LCLimitAmt = 0, System.DBNull.Value, Me.LCLimitAmt)
                .Rows(0).Item("LCUsedLimitAmt") = IIf(Me.LCUsedLimitAmt = 0, System.DBNull.Value, Me.LCUsedLimitAmt)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one limit by account and limit number. Returns True only when a row came back. When
    ''' none did, it returns False and the properties keep whatever they held before, though rsMain
    ''' is still replaced by the returned table.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pLimitNo As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As New CBSData.dGuaranteeLimit
        Try
            objData = New CBSData.dGuaranteeLimit
            ' CLng turns the Double account number into a whole Long before the lookup; for
            ' example, 1234.0 is passed as 1234.
            rsMain = objData.GetRecord(CLng(pAcno), pLimitNo, "", Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties through the data layer, then, for qualifying saves, adds Limit
    ''' to the customer credit line's used non-fund amount. Returns the data layer's result. When
    ''' the credit line step runs, that result is replaced by the credit line save result, or by
    ''' False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As New CBSData.dGuaranteeLimit
        Dim objCredit As New bCustomerCreditLine
        Try
            objData = New CBSData.dGuaranteeLimit
            ' With no loaded row, GetRecord(Nothing, Nothing) runs; Nothing converts to 0 for both
            ' parameters, so rsMain becomes whatever table the data layer returns for account 0
            ' and limit 0. In Update mode FillRs then needs a row in that table or Rows(0) throws.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                rsMain = New DataTable
                Call GetRecord(Nothing, Nothing)
            End If
            ' Insert adds a fresh row before FillRs writes row 0; Update writes over the row
            ' already loaded by GetRecord.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reads LimitNo back from row 0 after the save, so a number filled in by the data
                ' layer becomes this object's LimitNo.
                Me.LimitNo = rsMain.Rows(0).Item("LimitNo")
            End If

            ' And binds tighter than Or, so this reads (saved And Insert) Or (saved And Update And
            ' blnPass); an update made outside Pass never reaches the credit line step.
            If InsertUpdateRecord And UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Or InsertUpdateRecord And UpdateMode = Enums.EnumClass.DataUpdateEnum.Update And blnPass Then
                ' The literal mode numbers 1 and 2 are paired with IsEntryFromNewAcOpen. An
                ' ordinary entry charges the credit line only when UpdateMode equals 1, and an
                ' entry from account opening only when it equals 2.
                If (UpdateMode = 1 And Not IsEntryFromNewAcOpen) Or (UpdateMode = 2 And IsEntryFromNewAcOpen) Then
                    objCredit = New bCustomerCreditLine
                    ' The credit line is found by GuaranteeLineNo and the customer that
                    ' gCustomerID resolves from AcNo.
                    If objCredit.GetRecord(GuaranteeLineNo, gCustomerID(AcNo), 0) Then
                        ' Example: a UsedNonFundAmt of 40,000 and a Limit of 10,000 give 50,000,
                        ' which is saved in Update mode; Reject later subtracts the same Limit.
                        objCredit.UsedNonFundAmt = objCredit.UsedNonFundAmt + Limit
                        InsertUpdateRecord = objCredit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0766") & "|" 'Invalid Customer Credit Line .So Limit is not adjustable.
                        ' The guarantee row was already saved by the data layer call above; only
                        ' the returned result becomes False.
                        InsertUpdateRecord = False
                    End If
                End If
            End If
            objData = Nothing
            objCredit = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when every check passes. Each failure appends one "|"-terminated message
    ''' and jumps to ExitFn with IsValid still False. The checks run in order: the customer exists,
    ''' a credit line exists for GuaranteeLineNo and that customer, Limit fits the free non-fund
    ''' amount, and Limit fits the available security drawing power.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim lngCustID As Integer
        Dim boolValid As Boolean
        Dim curSecurityAmount As Decimal
        Dim objCredit As bCustomerCreditLine
        Try
            objCredit = New bCustomerCreditLine
            lngCustID = gCustomerID(AcNo)
            ' A customer id of 0 from gCustomerID is treated as no customer for the account.
            If lngCustID = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0767") & "|" 'Invalid mandate.Not able to find CustId.
                GoTo ExitFn
            End If

            'Check with Customer Credit Line
            objCredit = New bCustomerCreditLine
            boolValid = objCredit.GetRecord(Me.GuaranteeLineNo, lngCustID, 0)
            If Not boolValid Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0768") & "|"
                'Invalid Customer Credit Line for this customer.
                GoTo ExitFn
            End If
            ' The free amount is NonFundAmount minus UsedNonFundAmt. With 100,000 and 70,000 it is
            ' 30,000, so a Limit of 35,000 fails and 30,000 passes, because the test is strictly
            ' greater.
            If Limit > objCredit.NonFundAmount - objCredit.UsedNonFundAmt Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0769") & "|"
                'Guarantee Limit exceeded available limit in Credit Line.
                GoTo ExitFn
            End If
            ' Cooperative banks jump straight to success and skip the security drawing power
            ' check.
            If GetBankNature = BankNatureEnum.CoOperativeBank Then GoTo label

            ' FetchWorkingDate's result is turned into a Date by CDate inside GetSecurityLineAmt.
            ' A value that cannot convert throws, and the error is wrapped by LANVOVEXError.
            curSecurityAmount = GetSecurityLineAmt(lngCustID, FetchWorkingDate(BranchCode))
            ' For example, a drawing power of 25,000 rejects a Limit of 25,001 but accepts 25,000.
            If Limit > curSecurityAmount Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0770") & "|" 'Guarantee Limit exceeded Security line.No free security is available.
                GoTo ExitFn
            End If
label:
            IsValid = True
ExitFn:
            objCredit = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Asks bCustomerSecurityMaster for the customer's available drawing power as of the working
    ''' date, passing Nothing as the third argument.
    ''' </summary>
    Private Function GetSecurityLineAmt(ByVal pCustId As Integer, ByVal vWorkingDate As Object) As Decimal
        'Purpose: The function returns available drawing power of the security line matched
        Dim objSecurity As New bCustomerSecurityMaster
        Try

            objSecurity = New bCustomerSecurityMaster
            GetSecurityLineAmt = objSecurity.GetAvailableDrawingPower(pCustId, CDate(vWorkingDate), Nothing)

            objSecurity = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityLineAmt", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer; pSpr is 0 when the caller leaves it out.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        'This Function Will return List of Unauthorised Guarantee Limit entries
        Try
            Dim objData As New CBSData.dGuaranteeLimit
            GetUnAuthorisedList = objData.GetUnAuthorisedList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Authorises a limit. It reloads the record, refuses when the supervisor is the user who
    ''' entered it, then stamps the supervisor and Authorised = 1 and saves in Update mode. blnPass
    ''' is raised only around that save so InsertUpdateRecord's credit line step can run. Returns
    ''' False with Msg0028 in ErrorStr when the record is not found.
    ''' </summary>
    Public Function Pass(ByVal pAcno As Double, ByVal pLimitNo As Short, ByVal pSupervisor As Integer) As Boolean
        Dim objCredit As bCustomerCreditLine

        Try
            objCredit = New bCustomerCreditLine
            If Me.GetRecord(pAcno, pLimitNo) Then
                ' Leaving here returns False with nothing saved.
                If Me.Operator_Renamed = pSupervisor Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
                    'Gone Wrong.Operator of the Transaction and Supervisor Cannot be Same
                    Exit Function
                End If
                Me.Supervisor = pSupervisor
                Me.Authorised = 1
                blnPass = True

                Pass = Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                blnPass = False
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028")
                'Gone wrong.Record No Longer Exists in Database.
            End If
            objCredit = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Rejects a limit by reloading it and setting Supervisor, Authorised = 1 and Status Rejected.
    ''' For an entry from account opening, it saves the record and then lowers the customer's used
    ''' security by Limit. Otherwise it first subtracts Limit from the credit line's UsedNonFundAmt.
    ''' Both InsertUpdateRecord calls run with blnPass False, so the save itself does not change the
    ''' credit line again.
    ''' </summary>
    Public Function Reject(ByVal pAcno As Double, ByVal pLimitNo As Short, ByVal pSupervisor As Integer) As Boolean
        'Update Usage in Credit Line

        Dim objCredit As bCustomerCreditLine
        Dim objSecurity As CBSData.dCustomerSecurityMaster
        Try

            objCredit = New bCustomerCreditLine
            If Me.GetRecord(pAcno, pLimitNo) = False Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0771")
                '"GOne wrong.Record No Longer Exists in Database."
                Exit Function
            End If

            If IsEntryFromNewAcOpen Then
                Me.Supervisor = pSupervisor
                Me.Authorised = 1
                Me.Status = StatusEnum.Rejected
                blnReject = True
                ' A failed save skips the security adjustment and returns False.
                If Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) = False Then GoTo ExitFn
                'Here we are adjusting used security amount
                'In this case coz of insert instruction security does doesn't get updated when we Authorise the new operation
                'So on reject we don't come to know which security is def for which GL.
                'So used security is adjusted with the security line of CustId against loan need not to be adjusted
                'It may come from other branches also
                objSecurity = New CBSData.dCustomerSecurityMaster
                ' The customer comes from gCustomerID of the account and the amount is the full
                ' Limit of this record.
                objSecurity.UpdateUsedAmtForCustNo(gCustomerID(Me.AcNo), Me.Limit, False)
                Reject = True
                GoTo ExitFn
            End If

            objCredit = New bCustomerCreditLine
            If objCredit.GetRecord(Me.GuaranteeLineNo, gCustomerID(Me.AcNo), 0) Then
                ' Example: a UsedNonFundAmt of 50,000 less a Limit of 10,000 leaves 40,000, taking
                ' back the amount added when the limit was saved.
                objCredit.UsedNonFundAmt = objCredit.UsedNonFundAmt - Me.Limit
                If objCredit.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update) Then
                    Me.Supervisor = pSupervisor
                    Me.Authorised = 1
                    Me.Status = StatusEnum.Rejected
                    ' Runs only after the credit line save succeeded; Reject is True only when
                    ' both saves return True.
                    If (Me.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)) Then
                        Reject = True
                    End If
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0729")
                    '"Something went wrong while creating acc log entry."
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0730")
                '"Gone wrong.Cannot find customer credit line."
            End If

ExitFn:
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Prices a guarantee. It takes the branch grade from the branch master and the internal
    ''' account code from gAccountType. The commission pattern comes from the guarantee control
    ''' record for pStrGuaranteeType, and the default charge pattern from the branch grade and
    ''' account type charges for code 121. The calculator then gets the guarantee amount in both
    ''' amount positions. Returns 0 when no guarantee control record is found.
    ''' </summary>
    Public Function getCharges(ByVal pStrGuaranteeType As String, ByVal pCurGuarAmt As Decimal, ByVal pBrCode As Integer, ByVal pdblAcNo As Double, ByRef pRetCurMinChg As Decimal) As Decimal
        'Purpose: To calculate the charge or min charge for the given guarantee amount

        Dim objCharge As bChargeCalc
        Dim objGCtrl As bGuaranteeCtrl
        Dim objBrnAcTypeChg As bBrGradeAcTypeCharges
        Dim objBrnMst As bBranchMaster
        Dim intBrnGrade As Short
        Dim InternalAcCode As Short
        Dim strChgPattern As String
        Dim strCommPattern As String
        Dim curRetCharge As Decimal
        Dim dblNullDbl As Double
        Try
            objCharge = New bChargeCalc
            objGCtrl = New bGuaranteeCtrl
            objBrnAcTypeChg = New bBrGradeAcTypeCharges
            objBrnMst = New bBranchMaster

            strChgPattern = ""

            objCharge = New bChargeCalc
            objGCtrl = New bGuaranteeCtrl
            objBrnAcTypeChg = New bBrGradeAcTypeCharges
            objBrnMst = New bBranchMaster

            objBrnMst.GetRecord(pBrCode)
            intBrnGrade = objBrnMst.BranchGrade

            InternalAcCode = gAccountType(pdblAcNo)
            If objGCtrl.GetRecord(pStrGuaranteeType, EnumClass.GetRecordConditionEnum.vbBySanctionAuthority, EnumClass.GetRecordReasonEnum.vbForCharge, Nothing) Then
                strCommPattern = objGCtrl.CommPatternNo
            Else
                'Not able to get Detail from Guarantee control table
                Exit Function
            End If

            ' When no branch grade charge row matches, strChgPattern keeps the value set above.
            If objBrnAcTypeChg.GetRecord(intBrnGrade, InternalAcCode, 121) Then
                strChgPattern = objBrnAcTypeChg.DefPatternNo
            End If

            ' Apart from the account, code 121, both patterns, the amount and the branch, the
            ' remaining arguments are fixed values.
            curRetCharge = objCharge.GetRunTimeChgForPatternSubPattern(pdblAcNo, 121, strChgPattern, strCommPattern, dblNullDbl, pCurGuarAmt, pCurGuarAmt, pBrCode, False, False, 0, 0, "", "", 0, False, 0, 0)
            getCharges = curRetCharge

            objCharge = Nothing
            objGCtrl = Nothing
            objBrnAcTypeChg = Nothing
            objBrnMst = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCharges", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same lookups as getCharges, but without a guarantee type. The sanction key is the
    ''' first column of the first row from GetList by sanction authority. The calculator is called
    ''' with amounts of 0 and True in the position where getCharges passes its first False. Returns
    ''' 0 when no control record is found.
    ''' </summary>
    Public Function GetDefaultMinCharge(ByVal pCurGuarAmt As Decimal, ByVal pBrCode As Integer,
                                        ByVal pdblAcNo As Double) As Decimal
        'Purpose: To Calculate default min charge

        Dim objCharge As bChargeCalc
        Dim objGCtrl As bGuaranteeCtrl
        Dim objBrnAcTypeChg As bBrGradeAcTypeCharges
        Dim objBrnMst As bBranchMaster
        Dim intBrnGrade As Short
        Dim InternalAcCode As Short
        Dim strChgPattern As String
        Dim strCommPattern As String
        Dim curRetCharge As Decimal
        Dim dblNullDbl As Double
        Dim rsTempData As New DataTable
        Dim vGuarantyCtlSanction As String = String.Empty
        Try
            objCharge = New bChargeCalc
            objGCtrl = New bGuaranteeCtrl
            objBrnAcTypeChg = New bBrGradeAcTypeCharges
            objBrnMst = New bBranchMaster

            strChgPattern = ""

            objCharge = New bChargeCalc
            objGCtrl = New bGuaranteeCtrl
            objBrnAcTypeChg = New bBrGradeAcTypeCharges
            objBrnMst = New bBranchMaster

            objBrnMst.GetRecord(pBrCode)
            intBrnGrade = objBrnMst.BranchGrade

            InternalAcCode = gAccountType(pdblAcNo)
            rsTempData = objGCtrl.GetList(EnumClass.GetRecordConditionEnum.vbBySanctionAuthority)
            If rsTempData.Rows.Count <> 0 Then
                ' Only the first row is used; with no rows, the key keeps its String.Empty
                ' starting value.
                vGuarantyCtlSanction = rsTempData.Rows(0)(0)
            End If
            If objGCtrl.GetRecord(vGuarantyCtlSanction, EnumClass.GetRecordConditionEnum.vbBySanctionAuthority, EnumClass.GetRecordReasonEnum.vbForCharge, Nothing) Then
                strCommPattern = objGCtrl.CommPatternNo
            Else
                'Not able to get Detail from Guarantee control table
                Exit Function
            End If

            If objBrnAcTypeChg.GetRecord(intBrnGrade, InternalAcCode, 121) Then
                strChgPattern = objBrnAcTypeChg.DefPatternNo
            End If

            curRetCharge = objCharge.GetRunTimeChgForPatternSubPattern(pdblAcNo, 121, strChgPattern, strCommPattern, dblNullDbl, 0, 0, pBrCode, True, False, 0, 0, "", "", 0, False, 0, 0)
            GetDefaultMinCharge = curRetCharge

            objCharge = Nothing
            objGCtrl = Nothing
            objBrnAcTypeChg = Nothing
            objBrnMst = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDefaultMinCharge", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Fills three ByRef outputs from the first row of the data layer's entry-time summary for the
    ''' account; callers read the results from those parameters.
    ''' </summary>
    Public Function GetLimitEntryTimeDtl(ByVal pAcno As Double, ByRef pNoOfLimit As Short,
                                 ByRef pTotalAvailLmt As Double, ByRef pAvailLmtNet As Double)
        Dim objData As New CBSData.dGuaranteeLimit
        Dim rsTemp As New DataTable
        Try
            objData = New CBSData.dGuaranteeLimit
            rsTemp = objData.GetLimitEntryTimeDtl(pAcno)

            ' Reads row 0 without checking the row count. An empty result throws, and the error is
            ' wrapped by LANVOVEXError. NoOfLimit is narrowed to Short.
            pNoOfLimit = rsTemp.Rows(0).Item("NoOfLimit")
            ' TotalAvailLimit and AvailLimit are converted to Double implicitly under Option
            ' Strict Off.
            pTotalAvailLmt = rsTemp.Rows(0).Item("TotalAvailLimit")
            pAvailLmtNet = rsTemp.Rows(0).Item("AvailLimit")

            objData = Nothing
            rsTemp = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitEntryTimeDtl", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs the cleanup, then tells the garbage collector not to finalize this object.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Runs the cleanup once. It clears and disposes rsMain and drops the reference, whatever the
    ''' disposing argument is.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)

        If Not (Me.disposed) Then

            Me.disposed = True

            If Not (rsMain Is Nothing) Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If

            rsMain = Nothing

        End If

    End Sub

End Class
