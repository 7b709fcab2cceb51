' Records a mobile charge in the TrnServices table and answers two lookups: whether a charge with
' a given unique ID exists, and which account MobileRechargePara holds for a currency. The insert
' runs on the connection and transaction the caller passes, so it commits or rolls back with the
' caller's other work. The lookups run through ExecuteScalar without that transaction.
Imports System.Data.Common

Public Class dTrnMobileCharge
    Inherits Solroza.Banking.CBS.CBSData.DataCommon
    Public UniqueID As Double
    Public TrnDate As Date
    Public TDBatchNumber As Integer
    Public ScrollID As Integer
    Public DebitAcNo As Double
    Public CreditAcno As Double
    Public Amount As Decimal
    Public Particulars As String
    Public RefNo As String
    Public Opr As String
    Public CustomerName As String
    Public EntryTime As Date
    Public ServiceType As String
    Public CompanyType As String
    Public Function InsertUpdate(ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Boolean
        Try

            Dim strSQL As String = "insert  into TrnServices (UniqueID,TrnDate,TDBatchNumber,ScrollID,DebitAcNo,CreditAcno,Amount,Particulars,RefNo,Opr,ServiceType,CompanyType,CustomerName) "
            ' Numeric and date fields are concatenated directly. Each text field has its single
            ' quotes doubled, so a value like it's stays inside its SQL literal.
            strSQL &= "values (" & Me.UniqueID & ",'" & _
                                        Me.TrnDate.ToString(SQLDATEFORMAT(False)) & "'," & _
                                        Me.TDBatchNumber & "," & _
                                        Me.ScrollID & "," & _
                                        Me.DebitAcNo & "," & _
                                        Me.CreditAcno & "," & _
                                        Me.Amount & ",'" & _
                                        Replace(Me.Particulars, "'", "''") & "','" & _
                                        Replace(Me.RefNo, "'", "''") & "','" & _
                                        Replace(Me.Opr, "'", "''") & "','" & _
                                        Replace(Me.ServiceType, "'", "''") & "','" & _
                                        Replace(Me.CompanyType, "'", "''") & "','" & _
                                        Replace(Me.CustomerName, "'", "''") & "')"

            ExecuteQuery(strSQL, pConnObj, pTransObj)
            Return True
        Catch ex As Exception
            LANVOVEXError(ex, "InsertUpdate", "dtransaction.vbdTrnTicketBook", True)
            ' The error is logged first, and then Throw rethrows the original exception with its
            ' stack trace, which lets the caller roll back its transaction.
            Throw
        End Try

    End Function

    Public Function IsChargeWithThisID(ByVal lngUniqueId As Long) As Boolean
        Try
            Dim objCount As Object
            Dim strsql As String = "Select count(*) from TrnServices where UniqueID=" & lngUniqueId
            objCount = ExecuteScalar(strsql, True)
            ' A missing or DBNull result counts as zero, so the check returns False rather than
            ' failing. Any count above zero, such as 2, returns True.
            If IsNothing(objCount) OrElse IsDBNull(objCount) Then
                objCount = 0
            End If
            If CLng(objCount) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            LANVOVEXError(ex, "IsChargeWithThisID", "dtransaction.dTrnMobileCharge", True)
            Throw
        End Try

    End Function

    Public Function GetMobileRechargeAcNo(ByVal pCurrencyCode As String) As Long
        Try
            Dim objAcNo As Object
            ' Concatenating with "" turns Nothing into a string, which is then trimmed,
            ' upper-cased and quote-escaped. Comparing it against UPPER(CurrencyCode) makes the
            ' match case-insensitive, so " usd " is sent as 'USD'.
            Dim strsql As String = "Select AcNo from MobileRechargePara where UPPER(CurrencyCode)='" & Replace((pCurrencyCode & "").Trim.ToUpper, "'", "''") & "'"
            objAcNo = ExecuteScalar(strsql, True)
            ' When no row matches, the account number comes back as 0.
            If IsNothing(objAcNo) OrElse IsDBNull(objAcNo) Then
                objAcNo = 0
            End If
            Return CLng(objAcNo)
        Catch ex As Exception
            LANVOVEXError(ex, "GetMobileRechargeAcNo", "dtransaction.dTrnMobileCharge", True)
        End Try

    End Function
   
End Class
