''' <summary>
''' Reads and saves LCCONTROL rows through the inherited OpenDataTable and UpdateDataTable helpers,
''' and every failure is rethrown through LANVOVEXError with the method and module name. GetRecord
''' fetches one currency's control row with its GL account names. GetRecForBaseAndCallingCode first
''' reads a code from BillsControl, then uses it to pick the LCCONTROL row. Only GetCurrencyTable
''' uses the class-level strSql; the other methods build queries in their own variables.
''' </summary>
Public Class dLcControl
    Inherits DataCommon
    Dim strSql As String = ""
    Const TableName As String = "LCCONTROL"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLcControl"
    ''---------------------------------------------------------------------
    Public Function GetRecord( _
                    ByVal pCurrencyCode As String, _
                    Optional ByRef sQuery As String = "") _
                    As DataTable
        '----------------------------------------------------------------------
        Try
            ' A non-blank sQuery from the caller is run as given. Because sQuery is ByRef, the
            ' built default query is handed back to the caller. The left outer joins keep the
            ' control row even when an account number has no match, leaving that name null. The
            ' currency is matched without regard to case, and quotes are doubled, so O'X becomes
            ' 'O''X'.
            If sQuery.Trim = "" Then
                sQuery = "Select L.*, " & _
                    " ag.Name as ContralAssetGLAcName, " & _
                    " li.Name as ContraLiabilityGLAcName, " & _
                    " mr.Name as MarginGLAcName, " & _
                    " co.Name as CommissionPLAcName, " & _
                    " ch.Name as ChargesPLAcName " & _
                    " from LCCONTROL l " & _
                    " Left outer join accounts ag on ag.AcNo = l.ContralAssetGLAcNo " & _
                     " Left outer join accounts li on li.AcNo = l.ContraLiabilityGLAcNo " & _
                     " Left outer join accounts mr on mr.AcNo = l.MarginGLAcNo " & _
                     " Left outer join accounts co on co.AcNo = l.CommissionPLAcNo " & _
                     " Left outer join accounts ch on ch.AcNo = l.ChargesPLAcNo " & _
                      " WHERE upper(L.Currency) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "'"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        '----------------------------------------------------------------------
    End Function
    ''---------------------------------------------------------------
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        '----------------------------------------------------------------------
        Try
            ' The row changes in dt are saved by UpdateDataTable, and its Boolean result is
            ' returned as is.
            InsertUpdateRecord = UpdateDataTable(dt, True)
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        '----------------------------------------------------------------------
    End Function
    Const vcBillsCtrlTable = "BillsControl"
    Public Function GetRecForBaseAndCallingCode( _
                    ByVal pBaseType As Int16, _
                    ByVal pCallingCode As String, _
                    ByVal pCurrencyCode As Int32, _
                    Optional ByVal sQuery As String = "") _
                    As DataTable
        '----------------------------------------------------------------------
        Dim dt As New DataTable
        Dim strSql As String
        Try
            ' Only the first column of the first matching BillsControl row is used.
            strSql = dbHelper.GetSelectQuery(vcBillsCtrlTable) & _
                " where BaseType = " & pBaseType & _
                " and UPPER(CallingCode) = '" & pCallingCode.ToUpper.Replace("'", "''") & "'"

            dt = OpenDataTable(strSql, TableName, True)
            ' Nothing is returned, not an empty table, when no row matches or its first value is
            ' null. This check runs even when sQuery is supplied.
            If dt.Rows.Count = 0 Then Return Nothing
            If dt.Rows(0).IsNull(0) Then Return Nothing

            Dim vValue As Object = dt.Rows(0).Item(0)

            ' pCurrencyCode is compared with BranchCode, and vValue is joined in without quotes.
            ' Here sQuery is ByVal, so the caller never sees the built query.
            If sQuery.Trim = "" Then
                strSql = dbHelper.GetSelectQuery(TableName) & _
                    " where BranchCode = " & pCurrencyCode & " and Code = " & vValue
            Else
                strSql = sQuery
            End If

            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForBaseAndCallingCode", gModuleName, True)
        End Try
        '----------------------------------------------------------------------
    End Function

    Function GetCurrencyTable() As DataTable
        Try
            strSql = "Select Code from currency"
            ' The table name is passed as an empty string.
            Return OpenDataTable(strSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyTable", gModuleName, True)
        End Try
    End Function
End Class
