' Reads and updates rows of the AccountCodes table for one account number (Acno): the whole
' record, the borrower code, the industry and priority-sector values, and the stored risk score
' and category. Each method builds its SQL by joining the account number into the text and runs it
' through helpers inherited from DataCommon. Any exception is passed to LANVOVEXError with a
' method name and gModuleName, and its result is thrown. The name of the null-substitute function
' comes from GetIsNullForSQL rather than being written into the SQL.
#Region "References"
Imports Solroza.Banking.CBS.Enums

#End Region

Public Class dAccountcodes : Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountcodes"
    Protected Const TableName As String = "AccountCodes"


    ''' <summary>
    ''' If sQuery is blank or only spaces, the full AccountCodes row for AccountID is selected.
    ''' Otherwise the caller's query runs as given and AccountID is ignored. sQuery must not be
    ''' Nothing, since Trim is called on it.
    ''' </summary>
    Public Function GetRecord(ByRef AccountID As Double, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim sSelect As String
            If sQuery.Trim() = "" Then
                sSelect = dbHelper.GetSelectQuery(TableName) & " where Acno = " & AccountID
            Else
                sSelect = sQuery
            End If
            Return OpenDataTable(sSelect, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves dt through UpdateDataTable and returns its result. Unlike
    ''' dAccountFreez.InsertUpdateRecord, no key value is filled in here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Single quotes are doubled, so a code such as O'B is written as O''B inside the SQL literal.
    ''' Returns True when ExecuteQuery reports a nonzero count, and False when no AccountCodes row
    ''' has that acno.
    ''' </summary>
    Public Function UpdateAccBorrowerCode(ByVal acno As Double, ByVal BorrowerCode As String) As Boolean
        Try
            Dim iRs As Integer
            iRs = ExecuteQuery("update accountcodes set BorrowerCode='" & Replace(BorrowerCode, "'", "''") & "' where acno=" & acno, True, 180)
            If iRs <> 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateAccBorrowerCode", gModuleName, True)
        End Try
    End Function
    Public Function GetBorrowerCode(ByVal acno As Double) As String
        Try
            ' The null substitute turns a NULL BorrowerCode into an empty string.
            Return ExecuteScalar("select " & GetIsNullForSQL() & "(BorrowerCode,'') from AccountCodes where acno=" & acno, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBorrowerCode", gModuleName, True)
        End Try
    End Function
    'Select one record from table which are used for calculate risk categorization

    Public Function GetDataForAccountRiskCategorization(ByVal dblAcNo As Double) As DataTable
        Try
            ' The row is returned only when industry or PrioritySector is above zero, with NULL
            ' counted as 0. An account where both are zero or NULL gives an empty table.
            Dim sSql As String = "select " & GetIsNullForSQL() & "(a.industry,0) as industry," & GetIsNullForSQL() & "(a.PrioritySector,0) as PrioritySector from accountcodes a where (" & GetIsNullForSQL() & "(a.industry,0) > 0  or " & GetIsNullForSQL() & "(a.PrioritySector,0) > 0) and a.acno= " & dblAcNo
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForAccountRiskCategorization", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns RiskScore and writes RiskCategory into bytRiskType. NULL values in either column
    ''' come back as 0.
    ''' </summary>
    Public Function GetAccountRiskTypeAndScore(ByVal dblAcNo As Double, ByRef bytRiskType As Byte) As Integer
        Try
            Dim sSql As String = "select " & GetIsNullForSQL() & "(RiskScore,0) as RiskScore," & GetIsNullForSQL() & "(RiskCategory,0) as RiskCategory from accountcodes where acno=" & dblAcNo
            Dim dt As DataTable = OpenDataTable(sSql, "", True)
            ' When no row is found, the Try ends without a Return, so the function yields the
            ' Integer default 0 and bytRiskType keeps the caller's value.
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' The stored category must fit in a Byte (0 to 255), or the implicit conversion
                ' throws.
                bytRiskType = dt.Rows(0)("RiskCategory")
                Return dt.Rows(0)("RiskScore")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountRiskTypeAndScore", gModuleName, True)
        End Try
    End Function
End Class
