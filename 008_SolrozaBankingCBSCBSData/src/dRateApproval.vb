' Stores and reads rate change approval requests in the FRateApproval table. An operator raises a
' request with GenerateRateChangeRequest, which returns the new AutoId. A supervisor lists pending
' requests for a branch and working date with GetListForAuthorisation, then records a decision
' with ApproveRateChangeRequest. The other methods read one record, one user's requests or the
' operator id of a request, or save an edited DataTable through inherited helpers. Apart from
' SqlText, each method rethrows failures through LANVOVEXError with its own name and the module
' name.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient

Public Class dRateApproval
    Inherits DataCommon

    ''' <summary>
    ''' GetRecord, GetListForAuthorisation and GetOperatorId build their SQL from this constant, but
    ''' the insert, the update and GetRateApproveReqStatus spell the table name out, so renaming the
    ''' table means changing those too.
    ''' </summary>
    Const TableName As String = "FRateApproval"    'Change Table name according requirement
    Const gModuleName As String = "Rate Change Approval" 'Change Module Name according requirement

    Dim dtMain As New DataTable
    ''' <summary>
    ''' Only ApproveRateChangeRequest sets this, just before it rethrows, so callers can read the
    ''' raw message.
    ''' </summary>
    Public pErrorMessage As String

    ''' <summary>
    ''' Doubles each single quote so text can sit inside a quoted SQL literal, e.g. it's becomes
    ''' it''s.
    ''' </summary>
    Private Function SqlText(ByVal pValue As String) As String
        Return Replace(pValue, "'", "''")
    End Function

    ''' <summary>
    ''' Inserts one pending request and returns its AutoId. A buying or selling rate of 0 means the
    ''' current rate is looked up instead of using the value passed.
    ''' </summary>
    Function GenerateRateChangeRequest(ByVal pWorkingDate As Date, ByVal pCBSAcNo As Long, _
                                 ByVal pPartyName As String, ByVal pRecCurrency As String, ByVal pPayCurrency As String, _
                                  ByVal pAmount As Double, ByVal pCurrRate As Double, _
                                ByVal pSuggestedBuyingRate As Double, ByVal pSuggestedSellingRate As Double, _
                                 ByVal pRemarks As String, ByVal pOprUserId As String, _
                                 ByVal pTerminalId As Integer, ByVal pPassportNo As String, _
                                 ByVal pPassIssueDate As Object, ByVal pPassExpDate As Object, _
                                 ByVal pIssuePlace As String, ByVal pNationalId As String, _
                                 ByVal pBeneficiaryCode As Integer, ByVal pBranchCode As Integer, _
                                 ByVal pSuggestRate As Double, ByVal pEmail As String, _
                                 ByVal pBuyingRate As Double, ByVal pSellingRate As Double) As Integer

        Try

            Dim iAutoId As Integer : Dim sSQL As String = ""


            Dim BuyingRate As Object
            Dim SellingRate As Object
            ' The buying rate is looked up by the receive currency, while the selling rate below
            ' is looked up by the pay currency.
            If CDbl(pBuyingRate) = 0 Then
                sSQL = "SELECT BuyingRate FROM FCURRENCYRATEPARAMETER where Code = '" & SqlText(pRecCurrency) & "'"
                BuyingRate = ExecuteScalar(sSQL, True)
                ' If the lookup yields anything non-numeric, the stored rate becomes 0 rather than
                ' raising an error.
                BuyingRate = IIf(Not IsNumeric(BuyingRate), 0, BuyingRate)
            Else
                BuyingRate = pBuyingRate
            End If
            If CDbl(pSellingRate) = 0 Then
                sSQL = "SELECT SellingRate FROM FCURRENCYRATEPARAMETER where Code = '" & SqlText(pPayCurrency) & "'"
                SellingRate = ExecuteScalar(sSQL, True)
                SellingRate = IIf(Not IsNumeric(SellingRate), 0, SellingRate)
            Else
                SellingRate = pSellingRate
            End If
            ' Status and AuthoInd are inserted as 0, which is the value GetListForAuthorisation
            ' treats as pending. OprRunDate takes the working date, not the clock. The passport
            ' dates arrive as Object and go through CDate, so they must be convertible to dates.
            ' The trailing SELECT SCOPE_IDENTITY() runs in the same batch, so the scalar returned
            ' is the identity of this insert.
            sSQL = "Insert into FRateApproval (TrnDate,AcNo,PartyName,RecCurrency,PayCurrency,  Amount, CurrRate, CurrBuyingRate, CurrSellingRate,SuggestedBuyingRate,SuggestedSellingRate,Status,AuthoInd, OprUserId,OprRunDate,Remarks,TerminalId,PassportNo,PassIssueDate,PassExpDate,IssuePlace,NationalId,BeneficiaryCode,BranchCode,SuggestRate,Email) values (" & _
                          " '" & GetDateStringForSQL(pWorkingDate, False) & "'," & _
                          " " & pCBSAcNo & "," & _
                          " '" & SqlText(pPartyName) & "'," & _
                          " '" & SqlText(pRecCurrency) & "'," & _
                          " '" & SqlText(pPayCurrency) & "'," & _
                          " " & pAmount & "," & _
                          " " & pCurrRate & "," & _
                          " " & BuyingRate & "," & _
                          " " & SellingRate & "," & _
                          " " & pSuggestedBuyingRate & "," & _
                          " " & pSuggestedSellingRate & "," & _
                          " 0,0," & _
                          " '" & SqlText(pOprUserId) & "'," & _
                          " '" & GetDateStringForSQL(pWorkingDate, False) & "'," & _
                          " '" & SqlText(pRemarks) & "'," & _
                          " " & pTerminalId & "," & _
                          " '" & SqlText(pPassportNo) & "'," & _
                          " '" & GetDateStringForSQL(CDate(pPassIssueDate), False) & "'," & _
                          " '" & GetDateStringForSQL(CDate(pPassExpDate), False) & "'," & _
                          " '" & SqlText(pIssuePlace) & "'," & _
                          " '" & SqlText(pNationalId) & "'," & _
                          " " & pBeneficiaryCode & "," & _
                          " " & pBranchCode & "," & _
                          " " & pSuggestRate & "," & _
                          " '" & SqlText(pEmail) & "'" & _
                          " );SELECT SCOPE_IDENTITY()"

            iAutoId = CInt(ExecuteScalar(sSQL, True))

            Return iAutoId

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateRateChangeRequest", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Records the supervisor decision on one request. The return value reports whether any row was
    ''' updated.
    ''' </summary>
    Function ApproveRateChangeRequest(ByVal pAutoId As Integer, ByVal pAuthoInd As Integer, _
                                 ByVal pApprovRate As Double, ByVal pApproveBuyingRate As Double, ByVal pApproveSellingRate As Double, ByVal pSupUserID As String, _
                                 ByVal pSupRunDate As Date, ByVal pAuthoTerminalId As Integer, _
                                 ByVal pAuthoRemarks As String) As Boolean
        Try

            ' SupRunDate comes from the server's getdate(), so it reflects the database clock.
            Dim sSQL As String = "Update FRateApproval set AuthoInd = " & pAuthoInd & ", SupUserID = '" & SqlText(pSupUserID) & "' , SupRunDate = getdate(), AuthoTerminalId = " & pAuthoTerminalId & _
                                ",AuthRemarks='" & SqlText(pAuthoRemarks) & "'"
            ' Approved rates are written only when pAuthoInd is 1. Any other indicator records the
            ' supervisor, terminal and remarks but leaves the approved rate columns unchanged.
            If pAuthoInd = 1 Then
                sSQL += ",ApprovRate = " & pApprovRate & ",ApproveBuyingRate = " & pApproveBuyingRate & ", ApproveSellingRate = " & pApproveSellingRate & ""
            End If

            sSQL += " where AutoId  = " & pAutoId

            ' An AutoId that matches no row updates nothing and gives False.
            If ExecuteQuery(sSQL, True, 180) > 0 Then Return True Else Return False

        Catch ex As Exception
            pErrorMessage = ex.Message
            Throw LANVOVEXError(ex, "ApproveRateChangeRequest", gModuleName, True)
        End Try
    End Function


    Public Function GetRateApproveReqStatus(ByVal pOprUserId As String) As DataTable
        Try
            ' The user id is passed as parameter @p0 through OpenParamTable, not concatenated, so
            ' it needs no SqlText quoting.
            Dim sSQL As String = "SELECT AutoId,TrnDate,AcNo,PartyName,SuggestedBuyingRate,ApprovRate,AuthRemarks,Status,AuthoInd FROM FRateApproval where OprUserId = @p0"
            GetRateApproveReqStatus = OpenParamTable("", sSQL, pOprUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRateApproveReqStatus", gModuleName, True)
        End Try
    End Function

    Function InsertUpdateRecord(ByVal pdtMain As DataTable) As Boolean
        Try
            Return UpdateDataTable(pdtMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' A non-empty sQuery replaces the default query entirely, so pAuto is then ignored.
            ' The result is still opened under TableName.
            If sQuery = "" Then sQuery = "SELECT * From " & TableName & " where Autoid= " & pAuto
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Function GetListForAuthorisation(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, Optional pSpr As Integer = 0) As DataTable
        Try
            ' OprUserId and PartyName are returned a second time as AlphaCode and Name, alongside
            ' every column. The dialect's null function treats a null AuthoInd as 0, so such rows
            ' also count as pending.
            Dim sSQL As String = "Select opruserid as AlphaCode,PartyName as Name,* " & _
                        " From " & TableName & " where " & GetIsNullForSQL() & "(AuthoInd,0) = 0 "
            sSQL += " and BranchCode = " & pBranchCode & " "
            ' Only requests whose TrnDate equals the given working date are listed.
            sSQL += " and TrnDate = '" & GetDateStringForSQL(pTrnDate, False) & "' "
            ' Pending requests come back in AutoId order.
            sSQL += " order by autoid"
            GetListForAuthorisation = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    Public Function GetOperatorId(ByVal pAutoId As Integer) As Integer
        Dim sSQL As String = ""
        Try
            sSQL = "select OprUserId from " & TableName & " where autoid  = " & pAutoId & ""
            ' CInt needs the stored OprUserId to be numeric text. Otherwise the conversion fails
            ' and is rethrown through LANVOVEXError.
            GetOperatorId = CInt(ExecuteScalar(sSQL, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOperatorId", gModuleName, True)
        End Try
    End Function
End Class
