' Reads and updates clearing entries for one branch and one clearing date. Every public method
' uses the same base condition: Status through GetIsNullForSQL with default 0 equal to 2,
' Authorised=1, LockTrn and CreditMultiIndicator zero or null, LotNo above zero, matching
' BranchCode, and TrnDate equal to the GetDateStringForSQL text. To this each method may add an
' optional ClgType and Auto filter. The readers return the result of OpenDataTable, and the two
' updaters run a count first and then call ExecuteQuery. Any failure is rethrown through
' LANVOVEXError with the method name and gModuleName.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSFunctions

Partial Public Class dClearingTransactions
    Inherits DataCommon
#Region "Class Members"
#End Region
    ''' <summary>
    ''' Returns the clearing rows whose account joins to an account type on both actype and currency
    ''' code and whose account basetype is 4, plus that type's appintattran with 0 as the default.
    ''' </summary>
    Public Function GetRsForAdvanceReleaseMarking(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim strFilter, sSql As String
            strFilter = ""
            ' Val reads only the leading number, so "1,2" becomes " And ClgType In (1)" and a
            ' non-numeric value becomes In (0). The In list therefore never holds more than one
            ' type.
            If IsNothing(iClgType) = False Then
                If Trim(iClgType & "") <> "" Then strFilter = " And ClgType In (" & Val(iClgType) & ")"
            End If
            ' The list " 5, 9 " becomes " And Auto In (5,9)". A non-numeric item throws
            ' ArgumentException inside GetAutoNoInList, and the Catch below wraps it like any
            ' other error.
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then strFilter = strFilter & " And Auto In (" & GetAutoNoInList(vrAutoNos) & ")"
            End If
            ' Only c.* and appintattran are returned. The account and type tables act only as
            ' filters, and they add one row for each matching account and type pair.
            sSql = "Select c.*," & GetIsNullForSQL() & "(t.appintattran,0) as appintattran From ClearingTransactions c,accounts a,accounttype t  " & _
                        "Where  c.acno =a.acno  and t.code=a.actype and t.currencycode=a.currencycode and " & GetIsNullForSQL() & "(c.Status,0)=2 And c.Authorised=1 And (c.LockTrn=0 Or c.LockTrn Is Null) And (c.CreditMultiIndicator=0 Or c.CreditMultiIndicator Is Null) And c.LotNo>0 And a.basetype=4  And  c.BranchCode=" & BranchID & " And c.TrnDate='" & _
                        GetDateStringForSQL(vrClgDate, False) & "'" & strFilter

            ' The result holds whatever OpenDataTable returns for the built text. This method does
            ' not check whether it is empty or null.
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForAdvanceReleaseMarking", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same base condition as the advance query, but with no join. It keeps only entries whose
    ''' VoucherTakenFrom is Clearing, and the columns come from dbHelper.GetSelectQuery(TableName).
    ''' </summary>
    Public Function GetRsForInwardCheques(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim strFilter, sSql As String
            strFilter = ""
            If IsNothing(iClgType) = False Then
                If Trim(iClgType & "") <> "" Then strFilter = " And ClgType In (" & Val(iClgType) & ")"
            End If
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then strFilter = strFilter & " And Auto In (" & GetAutoNoInList(vrAutoNos) & ")"
            End If
            sSql = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherTakenFrom=" & VoucherTakenFromEnum.Clearing & " And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForInwardCheques", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Differs from the inward cheque query only in the source test: VoucherTakenFrom must be
    ''' Transfer or CashIn instead of Clearing.
    ''' </summary>
    Public Function GetRsForOutwardReceive(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim strFilter, sSql As String
            strFilter = ""
            If IsNothing(iClgType) = False Then
                If Trim(iClgType & "") <> "" Then strFilter = " And ClgType In (" & Val(iClgType) & ")"
            End If
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then strFilter = strFilter & " And Auto In (" & GetAutoNoInList(vrAutoNos) & ")"
            End If
            sSql = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherTakenFrom in (" & VoucherTakenFromEnum.Transfer & "," & VoucherTakenFromEnum.CashIn & ") And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForOutwardReceive", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The same query again, with VoucherTakenFrom restricted to Bill.
    ''' </summary>
    Public Function GetRsForInwardBills(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As DataTable
        Try
            Dim strFilter, sSql As String
            strFilter = ""
            If IsNothing(iClgType) = False Then
                If Trim(iClgType & "") <> "" Then strFilter = " And ClgType In (" & Val(iClgType) & ")"
            End If
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then strFilter = strFilter & " And Auto In (" & GetAutoNoInList(vrAutoNos) & ")"
            End If
            sSql = dbHelper.GetSelectQuery(TableName) & " Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherTakenFrom=" & VoucherTakenFromEnum.Bill & " And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter

            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForInwardBills", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets Valid=1 on the TrnUtility rows that are linked to qualifying UtilityPayment clearing
    ''' entries. A count query runs first so that no update is issued when nothing qualifies.
    ''' </summary>
    Public Function UpdateUtilityStatusFromReleaseClg(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As Boolean
        Dim dt As DataTable
        Try
            Dim lRecordCount As Integer
            Dim strFilter, sSql, strAuto As String
            strFilter = ""
            If IsNothing(iClgType) = False Then
                If Trim(iClgType & "") <> "" Then strFilter = " And ClgType In (" & Val(iClgType) & ")"
            End If
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then strFilter = strFilter & " And Auto In (" & GetAutoNoInList(vrAutoNos) & ")"
            End If
            sSql = "Select Count(*) From ClearingTransactions Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType=" & VoucherTypesEnum.UtilityPayment & " And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter
            dt = OpenDataTable(sSql, TableName, True)
            ' A Count(*) query returns one row. If that cell is null or zero, Exit Try skips the
            ' Return, and the function ends with the Boolean default False. The result is True
            ' only when an update was attempted.
            If IsNothing(dt) Then Exit Try
            If IsDBNull(dt.Rows(0).Item(0)) Then Exit Try
            If dt.Rows(0).Item(0) = 0 Then Exit Try

            sSql = ""
            ' This subquery returns ValueAuto and not Auto. Any Auto filter in strFilter selects
            ' clearing entries by their own Auto, while the TrnUtility rows are then matched
            ' through the ValueAuto those entries carry.
            strAuto = "Select ValueAuto As GAuto From ClearingTransactions Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType=" & VoucherTypesEnum.UtilityPayment & " And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter

            ' A non-blank list uses one plain In subquery for every database type. A blank or
            ' absent list falls through to the database-specific forms, and those forms are
            ' identical in both outer branches.
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then
                    sSql = "Update TrnUtility Set Valid=1 Where BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And Auto In (" & strAuto & ")"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' For Oracle, the subquery is extended with outer alias conditions, including
                    ' A.Auto=ValueAuto. This makes it correlated, so each TrnUtility row is tested
                    ' only against clearing entries whose ValueAuto equals its own Auto, on the
                    ' same date and branch.
                    sSql = "Update TrnUtility A Set A.Valid=1 Where A.Auto In (" & strAuto & " And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID & " And A.Auto=ValueAuto) And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID
                Else
                    ' For other database types, the subquery becomes a derived table C. The update
                    ' is then joined to C on Auto=GAuto, limited to the same date and branch.
                    sSql = "Update TrnUtility  Set Valid=1 From (" & strAuto & ") C Where TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And BranchCode=" & BranchID & " And TrnUtility.Auto=C.GAuto"
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = "Update TrnUtility A Set A.Valid=1 Where A.Auto In (" & strAuto & " And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID & " And A.Auto=ValueAuto) And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID
                Else
                    sSql = "Update TrnUtility  Set Valid=1 From (" & strAuto & ") C Where TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And BranchCode=" & BranchID & " And TrnUtility.Auto=C.GAuto"
                End If
            End If
            ' The affected row count is stored but not used. The method returns True as soon as
            ' ExecuteQuery completes, even if no TrnUtility row changed.
            If sSql <> "" Then lRecordCount = ExecuteQuery(sSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUtilityStatusFromReleaseClg", gModuleName, True)
        Finally
            ' Only the local reference is cleared here. The DataTable is not disposed, and the
            ' Boolean result is not affected.
            If Not IsNothing(dt) Then
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the utility update for Government voucher entries and the TrnGovernment table. It
    ''' has the same count check, the same ValueAuto linkage and the same False result when nothing
    ''' qualifies. It has no Finally block.
    ''' </summary>
    Public Function UpdateGovtStatusFromReleaseClg(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrAutoNos As Object = Nothing) As Boolean
        Dim dt As DataTable
        Try
            Dim lRecordCount As Integer
            Dim strFilter, sSql, strAuto As String
            strFilter = ""
            If IsNothing(iClgType) = False Then
                If Trim(iClgType & "") <> "" Then strFilter = " And ClgType In (" & Val(iClgType) & ")"
            End If
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then strFilter = strFilter & " And Auto In (" & GetAutoNoInList(vrAutoNos) & ")"
            End If
            sSql = "Select Count(*) From ClearingTransactions Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType=" & VoucherTypesEnum.Government & " And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter
            dt = OpenDataTable(sSql, TableName, True)
            ' If no qualifying Government entry exists, the function leaves here and returns False
            ' without issuing an update.
            If IsNothing(dt) Then Exit Try
            If IsDBNull(dt.Rows(0).Item(0)) Then Exit Try
            If dt.Rows(0).Item(0) = 0 Then Exit Try

            sSql = ""
            strAuto = "Select ValueAuto As GAuto From ClearingTransactions Where " & GetIsNullForSQL() & "(Status,0)=2 And Authorised=1 And (LockTrn=0 Or LockTrn Is Null) And (CreditMultiIndicator=0 Or CreditMultiIndicator Is Null) And LotNo>0 And VoucherType=" & VoucherTypesEnum.Government & " And " & " BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "'" & strFilter

            ' As in the utility update, a non-blank Auto list selects the portable In subquery
            ' form. The Oracle and other-database forms are used only when no list is given.
            If IsNothing(vrAutoNos) = False Then
                If Trim(vrAutoNos & "") <> "" Then
                    sSql = "Update TrnGovernment Set Valid=1 Where BranchCode=" & BranchID & " And TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And Auto In (" & strAuto & ")"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' This is the correlated Oracle form: the subquery is tied to each
                    ' TrnGovernment row through A.Auto=ValueAuto and repeats the date and branch
                    ' of the outer alias.
                    sSql = "Update TrnGovernment A Set A.Valid=1 Where A.Auto In (" & strAuto & " And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID & " And A.Auto=ValueAuto) And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID
                Else
                    sSql = "Update TrnGovernment Set Valid=1 From (" & strAuto & " ) C Where TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And BranchCode=" & BranchID & " And TrnGovernment.Auto=C.GAuto"
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    sSql = "Update TrnGovernment A Set A.Valid=1 Where A.Auto In (" & strAuto & " And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID & " And A.Auto=ValueAuto) And A.TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And A.BranchCode=" & BranchID
                Else
                    sSql = "Update TrnGovernment  Set Valid=1 From (" & strAuto & " ) C Where TrnDate='" & GetDateStringForSQL(vrClgDate, False) & "' And BranchCode=" & BranchID & " And TrnGovernment.Auto=C.GAuto"
                End If
            End If
            ' ExecuteQuery runs with 180 as its third argument, and the count it returns is kept
            ' only in lRecordCount.
            If sSql <> "" Then lRecordCount = ExecuteQuery(sSql, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateGovtStatusFromReleaseClg", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Normalises a comma-separated auto number list into numeric text for an SQL In clause. Each
    ''' item is parsed as a Decimal with the invariant culture and written back out in that culture.
    ''' </summary>
    Private Function GetAutoNoInList(ByVal vrAutoNos As Object) As String
        Dim sParts() As String = Trim(vrAutoNos & "").Split(","c)
        For i As Integer = 0 To sParts.Length - 1
            Dim dAuto As Decimal
            ' NumberStyles.Number with InvariantCulture accepts signs, a '.' decimal point and
            ' surrounding spaces. Because commas already split the items, a thousands separator
            ' cannot reach the parser. An empty item, as in "5,,6" or a trailing comma, fails
            ' parsing and throws.
            If Not Decimal.TryParse(sParts(i).Trim(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, dAuto) Then
                Throw New ArgumentException("Invalid auto number list.", "vrAutoNos")
            End If
            ' Writing the parsed value back removes the surrounding spaces, so " 12" becomes "12"
            ' and " 7.50 " becomes "7.50". The Decimal keeps its scale, which is why the trailing
            ' zero stays.
            sParts(i) = dAuto.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        ' The normalised items are joined with plain commas, so "3, 4" becomes "3,4" and can be
        ' placed directly inside the In parentheses.
        Return String.Join(",", sParts)
    End Function

End Class
