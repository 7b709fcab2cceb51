''' <summary>
''' Reads, saves and authorises customer signature records, and checks whether photos and signatures
''' still await authorisation. Each method sets blnUseSignServer to True before its query and clears
''' it in Finally. The overridden UseSignServer property hands that flag to the inherited data
''' methods while the call runs. The flag is instance state, so overlapping calls on one instance
''' see each other's setting.
''' </summary>
Public Class dCustomerSignatures
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerSignatures"
    Protected Const TableName As String = "CustomerSignatures"
    ''' <summary>
    ''' Starts False and is set only for the span of a single call.
    ''' </summary>
    Private blnUseSignServer As Boolean

    Protected Overrides ReadOnly Property UseSignServer() As Boolean
        Get
            Return blnUseSignServer
        End Get
    End Property

#Region "Already Exists"
    Public Function AlreadyExists( _
    ByVal pCustNo As Integer) As Boolean

        Dim dt As New DataTable
        Try
            blnUseSignServer = True
            Dim strSQL = "select count(*) from customersignatures" & _
             " where custno=" & pCustNo
            dt = OpenDataTable(strSQL, dt, TableName)

            ' True when at least one signature row exists for the customer; otherwise the result
            ' stays the Boolean default False.
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0).Item(0)) Then
                If dt.Rows(0).Item(0) > 0 Then
                    AlreadyExists = True
                    Exit Function
                End If
            End If
            dt = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AlreadyExists", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

#End Region

#Region "Get Record"
    Public Function GetRecord(ByVal pCustNo As Integer, _
    Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim strSql As String
        Try
            blnUseSignServer = True
            ' A non-blank sQuery is run as given, still with the sign-server flag on.
            If sQuery.Trim <> "" Then
                strSql = sQuery
            Else
                strSql = dbHelper.GetSelectQuery(TableName) & " where CustNo=" & pCustNo
            End If

            Return OpenDataTable(strSql, dt, TableName)


        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetRecord", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function
#End Region

#Region "Insert Update Record"
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            blnUseSignServer = True
            Return UpdateDataTable(dt)
        Catch eX As Exception
            Throw LANVOVEXError(eX, "InsertUpdateRecord", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

#End Region

#Region "Passes New Signatures"
    Public Function Pass(ByVal pCustNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Try
            Dim strSql As String
            blnUseSignServer = True
            ' Marks every signature row of the customer as authorised in one statement, writing
            ' the supervisor number as a quoted string along with the authorising node.
            strSql = "update customersignatures set authorised=1,supervisor='" & pSpr & "',AuthoNode=" & pAuthoNode & " where custno=" & pCustNo
            ExecuteQuery(strSql, , 180)
            Pass = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function

#End Region

#Region " PhotoSignCheck.. "

#Region "Sign, Photo Server Check ....IsPhotoSignUnAuthorised"

    ''' <summary>
    ''' Returns True when  any customer or coborrower his photo & signature un-authorised  
    ''' </summary>
    Public Function IsPhotoSignUnAuthorised(ByVal CustAcNo As Long, ByVal blnIsAcNo As Boolean) As Boolean

        Dim lngCnt As Integer
        Dim intMinorBefore18 As Integer
        Dim strSql As String

        Dim intBankNature As Short

        Try
            ' There are three cases. An account number checks Signatures through the sign server.
            ' For the listed bank natures, a customer number checks guardian signatures, with the
            ' flag off, only when the customer is marked minor. Any other bank nature checks
            ' CustSignHistory through the sign server.
            intBankNature = getBankNature()
            If blnIsAcNo = True Then
                blnUseSignServer = True
                ' Only rows with auto > 0 and Authorised 0 or NULL are counted.
                strSql = "SELECT COUNT(AcNo) FROM Signatures WHERE AcNo=" & CustAcNo & " AND " & GetIsNullForSQL() & "(Authorised,0)=0 and auto > 0 "
            ElseIf intBankNature = BankNatureEnum.TalleVex OrElse intBankNature = BankNatureEnum.FennoMex _
                OrElse intBankNature = BankNatureEnum.CyvaZa OrElse intBankNature = BankNatureEnum.CydeNex Then
                ' Minor is read while the flag is still False, with NULL counted as 0.
                strSql = "SELECT " & GetIsNullForSQL() & "(Minor,0) FROM Customer WHERE Code=" & CustAcNo
                intMinorBefore18 = ExecuteScalar(strSql)

                If intMinorBefore18 > 0 Then
                    blnUseSignServer = False
                    strSql = "SELECT COUNT(CustNo) FROM guardiansignatures WHERE CustNo=" & CustAcNo & " AND " & GetIsNullForSQL() & "(Authorised,0)=0 and auto > 0"
                End If
            Else
                blnUseSignServer = True
                strSql = "SELECT COUNT(CustNo) FROM CustSignHistory WHERE CustNo=" & CustAcNo & " AND " & GetIsNullForSQL() & "(Authorised,0)=0 and branchcode > 0 "
            End If

            ' Any positive count means something is still unauthorised; otherwise the result stays
            ' False.
            lngCnt = ExecuteScalar(strSql)
            If lngCnt > 0 Then
                IsPhotoSignUnAuthorised = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsPhotoSignUnAuthorised", gModuleName)
        Finally
            blnUseSignServer = False
        End Try
    End Function
#End Region

#Region "Signatories Photo Sign Check ..IsSignatoriesPhotoSignUnAuthorised"
    ''' <summary>
    ''' Reutrns True When any of the Account Signatories has un Authorised Photo
    ''' </summary>
    Public Function IsSignatoriesPhotoSignUnAuthorised(ByVal CustAcNo As Long, ByVal pSignatoriesNo As Integer) As Boolean

        Dim lngCnt As Integer
        Dim strSql As String

        Try
            blnUseSignServer = True
            ' Counts this signatory's rows on the account with Authorised 0 or NULL; any such row
            ' makes the result True.
            strSql = "SELECT COUNT(AcNo) FROM Signatures WHERE AcNo=" & CustAcNo & " AND " & GetIsNullForSQL() & "(Authorised,0)=0 and signatoriesNo = " & pSignatoriesNo

            lngCnt = ExecuteScalar(strSql)
            If lngCnt > 0 Then
                IsSignatoriesPhotoSignUnAuthorised = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSignatoriesPhotoSignUnAuthorised", gModuleName)
        Finally
            blnUseSignServer = False
        End Try

    End Function

#End Region

#End Region
End Class
