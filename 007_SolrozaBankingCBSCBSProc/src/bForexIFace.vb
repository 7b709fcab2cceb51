' Loads one account's customer, contact, currency and balance details into public fields, so a
' caller can read them after a single lookup call. GetPartyDetails fetches a row through
' dForexIFace and copies it into the fields with FillProperties. It then rejects closed or
' non-forex accounts, and finally adds limit, drawing power and shadow credit/debit amounts.
' GetGLDetails uses the same fetch-then-fill path for a GL account in a given branch, but checks
' only for closure. Both signal failure by returning False, and rsMain carries the fetched table
' from the lookup into FillProperties.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports System.Math
Imports Solroza.Banking.CBS


Public Class bForexIFace
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bForexIFace"

    ''' <summary>
    ''' Cleared at the start of each public lookup and set only when an account is rejected, so
    ''' False with an empty ErrorStr means an exception was caught.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Table shared between the public lookups and FillProperties, which reads only its first row.
    ''' </summary>
    Dim rsMain As DataTable
    Public CustomerNumber As Double
    Public BranchCode As Integer
    Public AlphaCode As String
    Public Acno As Double
    Public Name As String
    Public BaseType As Short
    Public CustType As Short
    Public CustBaseType As Short
    Public AcType As Short
    Public CurrencyCode As String
    ''' <summary>
    ''' Filled from the RoundOff column, defaulting to 2 when that column is null.
    ''' </summary>
    Public CurrencyDigitsAfterDecimal As Short
    Public ClearBalance As Decimal
    Public PendingClg As Decimal
    Public DraftClg As Decimal
    Public ExpImpCode As String
    Public ExRBICode As String
    Public ImRBICode As String
    Public EefcaCurr As String
    Public EefcaPer As Decimal
    Public TITLE As String
    Public ResAddress1 As String
    Public ResAddress2 As String
    Public ResAddress3 As String
    Public ResCity As String
    Public ResPin As String
    Public EmailID As String
    Public CellPhone As String
    Public ResPhone1 As String
    Public ResPhone2 As String
    Public OffPhone1 As String
    Public OffPhone2 As String
    Public OffFax As String
    Public CombinedLimitFlag As Short
    Public CountryCode As Short
    Public CountryName As String
    ''' <summary>
    ''' A value of 9 makes both lookups reject the account as closed.
    ''' </summary>
    Public Status As Short
    ''' <summary>
    ''' Limit and DrawingPower are left unchanged when no limit record is found, so on a reused
    ''' instance they can still hold the previous account's values.
    ''' </summary>
    Public Limit As Decimal
    Public DrawingPower As Decimal
    Public ShadowCr As Decimal
    Public ShadowDr As Decimal
    ''' <summary>
    ''' A null column also becomes 0 here, so missing data makes GetPartyDetails reject the account.
    ''' </summary>
    Public IsForexAppl As Short
    Public AcPassingInd As Integer
    Public AcTypeBrPassingInd As Integer
    Public OperationMode As String

    ''' <summary>
    ''' Order matters: Status and IsForexAppl are only known after FillProperties runs. The limit
    ''' and shadow steps use the Acno it sets and run only for open forex accounts.
    ''' </summary>
    Public Function GetPartyDetails(ByVal pAcNo As Double) As Boolean
        Dim aForexIFace As dForexIFace
        Try
            ErrorStr = ""
            aForexIFace = New dForexIFace

            rsMain = aForexIFace.GetPartyDetails(pAcNo)
            If rsMain.Rows.Count = 0 Then
                ErrorStr = "A/c Not Found"
                Return False
            End If
            FillProperties()
            If Status = 9 Then
                ErrorStr = "Given A/c Is Already Closed"
                Return False
            End If
            If IsForexAppl = 0 Then
                ErrorStr = "Specified A/c Is Not Applicable For Forex Dealing"
                Return False
            End If
            GetLimitDetails()
            GetShadowCrDr()
            Return True
        Catch ex As Exception
            ' Any exception, including one wrapped by the private helpers, ends here as False with
            ' ErrorStr still empty.
            Return False
        Finally
            ' Releases the table once the values have been copied into the fields.
            rsMain = Nothing
            aForexIFace = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Each nullable column gets a default of 0 or an empty string through IIf. Acno, Name,
    ''' BaseType, AlphaCode and AcType are read directly, so they are expected to be present. The
    ''' function returns no value.
    ''' </summary>
    Private Function FillProperties()
        Try

            With rsMain
                ' IIf evaluates both branches, which is harmless here because both only read the
                ' same column.
                OperationMode = IIf(IsDBNull(.Rows(0)("OperationMode")), "", .Rows(0)("OperationMode"))
                CustomerNumber = IIf(IsDBNull(.Rows(0)("CustomerNumber")), 0, .Rows(0)("CustomerNumber"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = .Rows(0)("Acno")
                Name = Trim(.Rows(0)("Name"))
                BaseType = .Rows(0)("BaseType")
                AlphaCode = .Rows(0)("AlphaCode")
                AcType = .Rows(0)("AcType")
                CustType = IIf(IsDBNull(.Rows(0)("CustType")), 0, .Rows(0)("CustType"))
                CustBaseType = IIf(IsDBNull(.Rows(0)("CustBaseType")), 0, .Rows(0)("CustBaseType"))
                CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                CurrencyDigitsAfterDecimal = IIf(IsDBNull(.Rows(0)("RoundOff")), 2, .Rows(0)("RoundOff"))
                ClearBalance = IIf(IsDBNull(.Rows(0)("ClearBalance")), 0, .Rows(0)("ClearBalance"))
                PendingClg = IIf(IsDBNull(.Rows(0)("PendingClg")), 0, .Rows(0)("PendingClg"))
                DraftClg = IIf(IsDBNull(.Rows(0)("DraftClg")), 0, .Rows(0)("DraftClg"))
                ExpImpCode = IIf(IsDBNull(.Rows(0)("ExpImpCode")), "", .Rows(0)("ExpImpCode"))
                ExRBICode = IIf(IsDBNull(.Rows(0)("ExRBICode")), "", .Rows(0)("ExRBICode"))
                ImRBICode = IIf(IsDBNull(.Rows(0)("ImRBICode")), "", .Rows(0)("ImRBICode"))
                EefcaCurr = IIf(IsDBNull(.Rows(0)("EefcaCurr")), "", .Rows(0)("EefcaCurr"))
                EefcaPer = IIf(IsDBNull(.Rows(0)("EefcaPer")), 0, .Rows(0)("EefcaPer"))
                TITLE = IIf(IsDBNull(.Rows(0)("TITLE")), "", .Rows(0)("TITLE"))
                ResAddress1 = IIf(IsDBNull(.Rows(0)("ResAddress1")), "", .Rows(0)("ResAddress1"))
                ResAddress2 = IIf(IsDBNull(.Rows(0)("ResAddress2")), "", .Rows(0)("ResAddress2"))
                ResAddress3 = IIf(IsDBNull(.Rows(0)("ResAddress3")), "", .Rows(0)("ResAddress3"))
                ResCity = IIf(IsDBNull(.Rows(0)("ResCity")), "", .Rows(0)("ResCity"))
                ResPin = IIf(IsDBNull(.Rows(0)("ResPin")), "", .Rows(0)("ResPin"))
                EmailID = IIf(IsDBNull(.Rows(0)("EmailID")), "", .Rows(0)("EmailID"))
                ResPhone1 = IIf(IsDBNull(.Rows(0)("ResPhone1")), "", .Rows(0)("ResPhone1"))
                ResPhone2 = IIf(IsDBNull(.Rows(0)("ResPhone2")), "", .Rows(0)("ResPhone2"))
                OffPhone1 = IIf(IsDBNull(.Rows(0)("OffPhone1")), "", .Rows(0)("OffPhone1"))
                OffPhone2 = IIf(IsDBNull(.Rows(0)("OffPhone2")), "", .Rows(0)("OffPhone2"))
                OffFax = IIf(IsDBNull(.Rows(0)("OffFax")), "", .Rows(0)("OffFax"))
                CellPhone = IIf(IsDBNull(.Rows(0)("CellPhone")), "", .Rows(0)("CellPhone"))
                CountryCode = IIf(IsDBNull(.Rows(0)("Country")), 0, .Rows(0)("Country"))
                CountryName = IIf(IsDBNull(.Rows(0)("CountryDesc")), "", .Rows(0)("CountryDesc"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                IsForexAppl = IIf(IsDBNull(.Rows(0)("IsForexAppl")), 0, .Rows(0)("IsForexAppl"))
                CombinedLimitFlag = IIf(IsDBNull(.Rows(0)("CombinedLimitFlag")), 0, .Rows(0)("CombinedLimitFlag"))
                ' The explicit CInt makes the Object returned by IIf become an Integer before
                ' assignment.
                AcPassingInd = CInt(IIf(IsDBNull(.Rows(0)("AcPassingInd")), 0, .Rows(0)("AcPassingInd")))
                AcTypeBrPassingInd = CInt(IIf(IsDBNull(.Rows(0)("AcTypeBrPassingInd")), 0, .Rows(0)("AcTypeBrPassingInd")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Function

    Private Function GetLimitDetails() As Boolean
        Dim aLnAcLimit As dLimitAccount = New dLimitAccount
        ' This local shadows the public BranchCode field, so the branch found for the limit lookup
        ' never overwrites the account's own branch.
        Dim BranchCode As Integer
        Dim strOut As String
        Dim arrLimit As Object
        Try
            BranchCode = gBranchCode(Acno)
            strOut = aLnAcLimit.GetLimitDetailsList(Acno, BranchCode)
            ' An empty result leaves the Try and falls to the end, returning the default False;
            ' GetPartyDetails ignores that result.
            If strOut = "" Then
                Exit Try
            End If
            ' The result holds limit then drawing power separated by "^". For example,
            ' "50000^45000" gives Limit 50000 and DrawingPower 45000, and Val turns non-numeric
            ' text into 0.
            arrLimit = Split(strOut, "^")
            Limit = Val(arrLimit(0))
            DrawingPower = Val(arrLimit(1))
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitDetails", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The ShadowCr and ShadowDr fields are passed straight to GetShadowBalances. This function has
    ''' no Return, so its Boolean result is always False.
    ''' </summary>
    Private Function GetShadowCrDr() As Boolean
        Dim aAccountMaster As dAccountMaster = New dAccountMaster
        Try
            aAccountMaster.GetShadowBalances(Acno, ShadowCr, ShadowDr)
            aAccountMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetShadowCrDr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetPartyDetails, error texts come from business resources. Forex applicability,
    ''' limits and shadow amounts are not checked or loaded.
    ''' </summary>
    Public Function GetGLDetails(ByVal pBranchCode As Integer, ByVal pAcNo As Double) As Boolean
        'Fetch the GLAccountWise Details for the Given GLACNo in the specified Branch
        Dim aForexIFace As dForexIFace = New dForexIFace
        Try
            ErrorStr = ""
            rsMain = aForexIFace.GetGLAccountDetails(pBranchCode, pAcNo)
            If rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0171")
                Return False
            End If
            FillProperties()
            If Status = 9 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0669")
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' rsMain is not cleared here, so the fetched table stays referenced until the next
            ' lookup replaces it.
            aForexIFace = Nothing
        End Try
    End Function
End Class
