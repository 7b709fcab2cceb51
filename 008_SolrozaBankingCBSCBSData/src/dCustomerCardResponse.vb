''' <summary>
''' Reads and saves card responses in CustomerCardResponse using the inherited DataCommon helpers,
''' wrapping any exception with LANVOVEXError before rethrowing it. New rows get keys from
''' GetNextAutoNo before UpdateDataTable writes the table. The authorisation list ties each response
''' to its card request through IDNumber. IsDuplicateCardNumber checks whether a card number already
''' belongs to a customer outside an account's holders.
''' </summary>
Public Class dCustomerCardResponse : Inherits DataCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSData.dCustomerCardResponse"
    Const TableName = "CustomerCardResponse"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Try
            Dim mSQLString As String = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            For Each Dr As DataRow In dt.Rows
                If Dr.RowState = DataRowState.Added Then
                    Dr.Item("Auto") = GetNextAutoNo(TableName)
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The inner join drops responses whose IDNumber matches no request Auto. The branch filter,
    ''' skipped for 9999, uses the request's branch code, and the Users left join keeps rows with no
    ''' known operator.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim mSQLString As String = "Select C.Auto,C.RecordDate,C.AccountNumber,C.BankAcNo,C.CardNumber,C.LastName,C.FirstName,C.EmbossLine1," & _
                                       "C.ExpiryDate,C.CardStatus,C.InstitutionNumber,C.CardEvent,C.ParentClientNo,C.ContractReference," & _
                                       "C.IDNumber,C.EventTime,C.Filler,C.DrivingLicence,U.AlphaCode as Operator " & _
                                       " From  CustomerCardResponse C Inner Join customercardrequest Cr on C.IDNumber=Cr.Auto" & _
                                       " Left Outer Join Users U on C.Operator=U.Code where " & GetIsNullForSQL() & "(C.Authorised,0) <> 1 "

            If pBranchCode <> 9999 Then
                mSQLString &= " and Cr.branchcode = " & pBranchCode
            End If

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when CustomerCards holds the card number for any customer who is neither the
    ''' account's primary customer nor a JointNames holder on it. A card held only by those holders,
    ''' or not present at all, gives False.
    ''' </summary>
    Public Function IsDuplicateCardNumber(ByVal pAcNo As Long, ByVal pCardNo As Decimal) As Boolean
        Try
            Dim mDt As DataTable
            Dim mSQLString As String = "Select AcNo from CustomerCards where CardNumber=" & pCardNo & " and CustNo not in "
            mSQLString = mSQLString & "   (select customernumber from accounts where acno=" & pAcNo & _
                                      "   Union select CustNo from JointNames where acno=" & pAcNo & ")"

            mDt = OpenDataTable(mSQLString, "", True)
            If mDt.Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicateCardNumber", gModuleName, True)
        End Try

    End Function

End Class
