' Reads and saves card-to-account links in the CustomerCardAccess table through the inherited
' DataCommon helpers. Each query is built as a SQL string and run by OpenDataTable or
' ExecuteScalar, and any exception is wrapped by LANVOVEXError with the method name and
' gModuleName before being rethrown. The lookups skip rows whose status is 9, with null read as 0.
' The authorisation and file-generation lists select rows by the Authorised flag.
' InsertUpdateRecord fills keys for new rows and then hands the table to UpdateDataTable.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS

Public Class dCustomerCardAccess : Inherits DataCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSData.dCustomerCardAccess"
    Const TableName = "CustomerCardAccess"

    ''' <summary>
    ''' Returns the rows linking one card number to one account, leaving out status 9. Both values
    ''' are concatenated as numbers, so no quoting is applied.
    ''' </summary>
    Public Function GetRecord(ByVal pCardNo As Decimal, ByVal pAcNo As Double) As DataTable
        Try
            Dim mSQLString As String = dbHelper.GetSelectQuery(TableName) & " where CardNumber = " & pCardNo & " and AcNo=" & pAcNo & " and " & GetIsNullForSQL() & "(status,0) <> 9 "

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByNewCardReqAuto(ByVal pNewCardReqAuto As Integer) As DataTable
        Try
            Dim mSQLString As String = dbHelper.GetSelectQuery(TableName) & " where NewCardReqAuto = " & pNewCardReqAuto & " and " & GetIsNullForSQL() & "(status,0) <> 9 "

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByNewCardReqAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only rows in the Added state get a key, with one GetNextAutoNo call per row. Modified and
    ''' deleted rows keep their Auto, and the whole table is then written in one UpdateDataTable
    ''' call.
    ''' </summary>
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
    ''' Lists links still awaiting authorisation, meaning Authorised is null or not 1. Accounts
    ''' supplies the name, and the Users left join keeps rows with no matching operator, giving them
    ''' a null Operator.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim mSQLString As String = "Select C.Auto,C.RecordDate,C.CardNumber,C.AcNo,A.Name,A.NewAccount,U.AlphaCode as Operator " & _
                                        " From Accounts A, CustomerCardAccess C Left Outer Join Users U on C.Operator=U.Code where " & _
                                        "C.AcNo=A.AcNo and " & GetIsNullForSQL() & "(C.Authorised,0) <> 1"

            ' A branch code of 9999 adds no filter; any other code is compared with the first four
            ' characters of BankAcNo.
            If pBranchCode <> 9999 Then
                mSQLString &= " and left(C.BankAcNo,4) = " & pBranchCode
            End If

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns only authorised links whose card is in CustomerCards with CardCategory 0 (null read
    ''' as 0) and whose RecordDate lies between the two dates, both ends included.
    ''' </summary>
    Public Function GetListForFileGenerate(ByVal pBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date)
        Try
            Dim mSQLString As String = "Select " & dbHelper.GetFieldNames(TableName, "c") & ",d.InstitutionNumber from CustomerCardAccess c, CustomerCards d " & _
                                       " where " & GetIsNullForSQL() & "(c.Authorised,0)=1 and c.cardnumber=d.cardnumber and c.RecordDate between '" & GetDateStringForSQL(pFromDate, False) & "' and '" & GetDateStringForSQL(pToDate, False) & "' "
            mSQLString = mSQLString & " and " & GetIsNullForSQL() & "(d.CardCategory,0)=0 "
            If pBranchCode <> 9999 Then
                mSQLString = mSQLString & " And C.BranchCode=" & pBranchCode
            End If

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForFileGenerate", gModuleName, True)
        End Try
    End Function

    Public Function GetCorrectionBatchId(ByVal pBranchCode As Integer, ByVal pAuto As Integer) As Integer
        Try
            Dim mSQLString As String = "Select ch.batchid from ChangeHistory ch where " & GetIsNullForSQL() & "(ch.Authorised,0)=0 and ch.FirstCode=" & pAuto
            Dim mValue As Object

            mValue = ExecuteScalar(mSQLString, True)

            ' ExecuteScalar yields the first column of the first row, so only one batch id is used
            ' when several ChangeHistory rows match. A null there becomes 0 before the Integer
            ' return.
            If IsDBNull(mValue) Then mValue = 0

            Return mValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName, True)
        End Try
    End Function
End Class
