' Reads and saves lost-card records in CustomerCardLostDetails: by Auto, by card number, by
' customer, and a branch list of records waiting for authorisation. The card-number and customer
' lookups skip rows whose Status is 9, treating a null Status as 0 through the function that
' GetIsNullForSQL supplies. Every method wraps failures with LANVOVEXError and rethrows them.
Imports Solroza.Banking.CBS.BaseClasses
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dCustomerCardLostDetails
    Inherits DataCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerCardLostDetails"
    Private Const TableName As String = "CustomerCardLostDetails"

    ''' <summary>
    ''' Has no Status filter, so a row with Status 9 is still returned by its Auto.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Dim dtData As DataTable
        Dim strSQL As String
        Try
            strSQL = GetSelectQuery(TableName) & " where Auto = " & pAuto
            dtData = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dtData
    End Function

    Public Function GetRecordByCardNo(ByVal pCardNo As Decimal) As DataTable

        Dim dtData As DataTable
        Dim strSQL As String
        Try
            strSQL = GetSelectQuery(TableName) & " where " & GetIsNullForSQL() & "(Status,0) <> 9 and CardNo = " & pCardNo
            dtData = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCardNo", gModuleName, True)
        End Try
        Return dtData
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' Only the first row is examined. On Oracle, a new record takes its Auto from the
            ' sequence SEQ_CustCardLostDtl; on other databases no Auto is set here. An empty table
            ' raises an error here, which is wrapped and rethrown.
            If dt.Rows(0).RowState = DataRowState.Added AndAlso DBType = DataBaseTypeEnum.Oracle Then
                dt.Rows(0)("Auto") = GetNextSequenceValue("SEQ_CustCardLostDtl")
            End If

            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetListByCustomerId(ByVal pCustNo As Integer) As DataTable
        Dim dtData As DataTable
        Dim strSQL As String
        Try
            strSQL = GetSelectQuery(TableName) & " where CustNo = " & pCustNo & " And " & GetIsNullForSQL() & "(Status,0) <> 9"
            dtData = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustomerId", gModuleName, True)
        End Try
        Return dtData
    End Function

    ''' <summary>
    ''' Lists rows whose Authorised is null or anything other than 1 for the branch, with no Status
    ''' filter. The outer join keeps a row whose Operator has no user, with Alphacode then null.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Dim dtData As DataTable
        Dim strSQL As String
        Try
            strSQL = "Select C.Auto,C.TrnDate,C.CustNo,C.AcNo, C.CardNo, C.BasicCardNo, C.EmbossedName," & _
                        "C.DeliveryDate,C.LostDate,C.Particulars,C.EntryTime, u.Alphacode " & _
                        " From CustomerCardLostDetails C Left Outer Join Users U on C.Operator=U.Code where " & GetIsNullForSQL() & "(C.Authorised,0) <> 1 and C.BranchCode=" & pBranchCode

            dtData = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustomerId", gModuleName, True)
        End Try
        Return dtData
    End Function

End Class
