' Reads and saves the mapping that ties a branch, user or account to a currency rate pattern, and
' supplies lookup lists of active patterns and of a branch's cashier codes. GetRecord returns the
' mapping rows and also fills RefName and dtdetail, which the caller reads afterwards.
Imports System.Data
Imports System.Data.OracleClient

Public Class dCurrencyRatePatternMapping
    Inherits DataCommon

    Const gModuleName As String = "Currency Rate Pattern Mapping"
    Dim TableName As String = "FCurrencyRatePatternMapping"
    Const HisTableName As String = "FHCurrencyRatePatternMapping"
    Dim dtMain As DataTable
    Dim dtHistory As DataTable
    ''' <summary>
    ''' These are filled by GetRecord, so read them only after calling it.
    ''' </summary>
    Public RefName As String
    Public dtdetail As DataTable

    ''' <summary>
    ''' pType picks the name lookup: 1 reads branchmaster, 2 reads users and 3 reads accounts, each
    ''' keyed by pRefNo.
    ''' </summary>
    Public Function GetRecord(ByVal pType As Integer, ByVal pRefNo As Long) As DataTable
        Try
            Dim sql As String
            Dim dtMain As DataTable

            sql = "select * from FCurrencyRatePatternMapping where Type = " & pType & " and RefNo = " & pRefNo & ""
            dtMain = OpenDataTable(sql, "FCurrencyRatePatternMapping", True)

            If Not dtMain Is Nothing AndAlso dtMain.Rows.Count > 0 Then
                If pType = 1 Then
                    sql = "Select " & GetIsNullForSQL() & "(Name,'') as Name from branchmaster where Code  = " & pRefNo & ""
                ElseIf pType = 2 Then
                    sql = "select " & GetIsNullForSQL() & "(Name,'') as Name from users where code = " & pRefNo & ""
                ElseIf pType = 3 Then
                    sql = "select " & GetIsNullForSQL() & "(Name,'') as Name from accounts where AcNo = " & pRefNo & ""
                End If
                RefName = CStr(ExecuteScalar(sql, True))

                ' Pattern details come from the first mapping row's PatternCode; a non-numeric
                ' value queries code 0.
                sql = "select CurrencyCode as Currency,* from FCurrencyRatePattern where Code = " & IIf(Not IsNumeric(dtMain.Rows(0)("PatternCode")), 0, dtMain.Rows(0)("PatternCode")) & ""
                dtdetail = OpenDataTable(sql, "FCurrencyRatePattern", True)
            Else
                ' With no mapping, both public fields are reset so that values from an earlier
                ' call are not left behind.
                RefName = ""
                dtdetail = Nothing
            End If
            Return dtMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal pdtMain As DataTable) As Boolean
        Try
            Return UpdateDataTable(pdtMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetPatternData() As DataTable
        Dim sMath As String = ""

        Try
            ' Only patterns whose status is 0 or null are listed.
            sMath = "Select distinct Code,Name from FCurrencyRatePattern where " & GetIsNullForSQL() & "(status,0)  = 0"
            GetPatternData = OpenDataTable(sMath, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchWiseCashier", gModuleName, True)
        End Try
    End Function

    Public Function GetCashierData(ByVal pBranchCode As Integer)
        Try
            ' Each cashier code of the branch appears once.
            Dim strQuery As String = "select Distinct code from Cashier where Branchcode=" & pBranchCode & ""
            GetCashierData = OpenDataTable(strQuery, "Cashier", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierData", gModuleName, True)
        End Try
    End Function
End Class
