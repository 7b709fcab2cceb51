'------------------------------------------------------------------------
Public Class dATMDetails
    Inherits DataCommon

    ''' <summary>
    ''' Each LANVOVEXError call in this class passes this name together with the failing method's
    ''' name, so a wrapped error carries the class it came from.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dATMDetails"
    ''' <summary>
    ''' Both GetRecord and GetList pass this name to OpenDataTable, so their results are named
    ''' ATMDetails even when a caller supplies its own query.
    ''' </summary>
    Private Const TableName As String = "ATMDetails"

    ''' <summary>
    ''' The shortname column is aliased to Name, so callers read this table through the same code
    ''' and Name columns that GetBranchCode returns.
    ''' </summary>
    Public Function GETCurrencycode() As DataTable
        Dim SQL As String

        Try
            SQL = "select code,shortname as Name from currency"
            GETCurrencycode = OpenDataTable(SQL, "currency", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETCurrencycode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' There is no filter, so every branch row comes back in whatever order the database returns
    ''' it.
    ''' </summary>
    Public Function GetBranchCode() As DataTable
        Dim SQL As String

        Try
            SQL = "select code,Name from BranchMaster"
            GetBranchCode = OpenDataTable(SQL, "BranchMaster", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists branch users who have a cashier account in the given currency. The inner join to
    ''' accounts leaves out cashier accounts whose teller GL number has no account row.
    ''' </summary>
    Public Function GetUser(ByVal Currencycode As String, ByVal Branchcode As Integer) As DataTable
        Dim sqlstr As String
        Try

            ' Branchcode is an Integer and goes in unquoted. The currency is upper-cased and its
            ' single quotes are doubled so that it stays inside the literal, and it is compared
            ' with UPPER of the column, so "usd" matches "USD".
            sqlstr = "select u.branchcode,u.code,u.alphacode,ca.tellerglacno,u.Name,ca.currencycode" & _
            " from users u,accounts a,CashierAccounts ca where ca.CashierId=u.Code" & _
             " and ca.tellerglacno = a.Acno and u.branchcode=" & Branchcode & " and UPPER(ca.currencycode)='" & Currencycode.ToUpper().Replace("'", "''") & "'"
            GetUser = OpenDataTable(sqlstr, "users", True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetUser", gModuleName, True))
        End Try
    End Function
    ''' <summary>
    ''' Both the currency and the alphacode are compared in upper case, so "ab1" finds a user stored
    ''' as "AB1". Only the Name column is selected.
    ''' </summary>
    Public Function GetUserName(ByVal Currencycode As String, ByVal Branchcode As Integer, ByVal Alphacode As String) As DataTable
        Dim sqlstr As String
        Try

            ' This matches on the user's own currencycode, not on CashierAccounts as GetUser does.
            sqlstr = "select u.Name" & _
            " from users u where u.branchcode=" & Branchcode & " and UPPER(u.currencycode)='" & Currencycode.ToUpper().Replace("'", "''") & "'" & _
                     " and UPPER(u.alphacode)='" & Alphacode.ToUpper().Replace("'", "''") & "'"
            GetUserName = OpenDataTable(sqlstr, "users", True)
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetUser", gModuleName, True))
        End Try
    End Function
    ''' <summary>
    ''' The caller's DataTable is passed straight to UpdateDataTable with no checks specific to
    ''' ATMDetails, and its Boolean is returned. Any exception is wrapped and rethrown, not
    ''' swallowed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When sQuery is supplied it is run as given, and ATMID and currencycode are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal ATMID As String, ByVal currencycode As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim SQL As String
        Try
            ' Only Nothing selects the built query. An empty string is not Nothing, so it would be
            ' sent to OpenDataTable as the query text.
            If IsNothing(sQuery) Then
                ' ATMID and currency are matched without regard to case.
                SQL = "SELECT ATMID, " & _
                      "CurrencyType, " & _
                      "BranchCode, " & _
                      "UserID,GLACNo,SMSReqCodeList,SMSRespAddress FROM ATMDetails where UPPER(atmid)='" & ATMID.ToUpper().Replace("'", "''") & "' and UPPER(currencytype)='" & currencycode.ToUpper().Replace("'", "''") & "'"
            Else
                ' sQuery is declared as Object, so its value is converted to String when it is
                ' assigned here.
                SQL = sQuery
            End If
            GetRecord = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim SQL As String
        Try

            ' The outer joins keep ATMs whose branch or GL account is missing. BranchName and Name
            ' are then NULL.
            SQL = " SELECT AD.ATMID, AD.CurrencyType, AD.BranchCode, AD.UserID,AD.GLACNo,A.Name,BM.Name AS BranchName,AD.SMSReqCodeList,AD.SMSRespAddress " & _
                    " FROM  ATMDetails AD LEFT OUTER JOIN " & _
                          " BranchMaster BM ON AD.BranchCode = BM.Code LEFT OUTER JOIN " & _
                      " Accounts a ON A.Acno = AD.GLACNo order by AD.ATMID"

            ' The rows are ordered by ATMID, so an ATM listed under several currencies appears as
            ' adjacent rows.
            GetList = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    Public Function IsATMAccount(ByVal pAcNo As Long) As Boolean
        Dim SQL As String
        Dim RetVal As Object
        Try
            ' pAcNo is a Long and is joined into the text as a bare number. Counting glacno leaves
            ' out rows where it is NULL, though the equality test already excludes them.
            SQL = "select count(glacno) from ATMDetails where glacno=" & pAcNo
            RetVal = ExecuteScalar(SQL, True)
            ' Appending "" turns Nothing or DBNull into an empty string, which Val reads as 0, so
            ' a missing result counts as False.
            If Val(RetVal & "") > 0 Then
                ' For example, a count of 2 gives Val("2") = 2, which is greater than 0, so the
                ' result is True. A count of 0 gives False.
                IsATMAccount = True
            Else
                IsATMAccount = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsATMAccount", gModuleName, True)
        End Try
    End Function

End Class
'==========================================================================================
Public Class dATMMaster
    Inherits DataCommon

    ''' <summary>
    ''' The dATMMaster class name is passed to each LANVOVEXError call in this class, so its errors
    ''' are told apart from those of dATMDetails, which uses the same method names.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dATMMaster"
    Private Const TableName As String = "ATMMaster"

    ''' <summary>
    ''' The ID is upper-cased and its single quotes are doubled before it is compared with
    ''' UPPER(atmid).
    ''' </summary>
    Public Function GetRecord(ByVal ATMID As String) As DataTable
        Dim SQL As String
        Try

            ' The ATM ID is matched without regard to case.
            SQL = "SELECT ATMId," & _
            "name," & _
            "Address1," & _
            "Address2," & _
            "Address3," & _
            "City," & _
            "State," & _
            "pin FROM ATMMaster where UPPER(atmid)='" & ATMID.ToUpper().Replace("'", "''") & "'"
            ' The result holds the ATM's name and address columns for the matching ID.
            GetRecord = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This method behaves the same as dATMDetails.InsertUpdateRecord: whatever the table holds
    ''' goes to UpdateDataTable unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The city code is an Integer concatenated without quotes. citycode is used as the filter but
    ''' is not among the returned columns.
    ''' </summary>
    Public Function GetListByCityCode(ByVal intCitycode As Integer) As DataTable
        Dim SQL As String
        Try

            SQL = "select ATMId," & _
            "name," & _
            "Address1," & _
            "Address2," & _
            "Address3," & _
            "City," & _
            "State," & _
            "pin  from ATMMaster where citycode=" & intCitycode

            ' There is no ORDER BY, so row order is left to the database.
            GetListByCityCode = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCityCode", gModuleName, True)
        End Try
    End Function
End Class
'==========================================================================================
Public Class dMasterCardAccounts
    Inherits DataCommon

    ''' <summary>
    ''' Errors raised in dMasterCardAccounts are tagged with this module name.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMasterCardAccounts"
    ''' <summary>
    ''' The table name under which both GetRecord and GetList results are loaded.
    ''' </summary>
    Private Const TableName As String = "MasterCardAccounts"

    ''' <summary>
    ''' When sQuery is supplied it is run as given, and BinSeries is ignored.
    ''' </summary>
    Public Function GetRecord(ByVal BinSeries As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim SQL As String
        Try

            ' When sQuery is Nothing, BinSeries is trimmed and its quotes are doubled, but it is
            ' not upper-cased, unlike the ATM lookups. Whether case matters therefore depends on
            ' how the database compares strings.
            If IsNothing(sQuery) Then
                SQL = "select binseries," & _
                " currencycode," & _
                " accountcode," & _
                " productname," & _
                " cardtype" & _
                " from mastercardaccounts where binseries = '" & BinSeries.Trim.Replace("'", "''") & "'"
            Else
                ' The custom query replaces the BIN filter completely and is converted from Object
                ' to String here.
                SQL = sQuery
            End If

            GetRecord = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The table's rows are passed unchanged to UpdateDataTable, and its Boolean result is
    ''' returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim SQL As String
        Try

            ' The columns are the same as in GetRecord, but there is no filter and no ORDER BY, so
            ' every BIN series row is returned in database order.
            SQL = " select binseries," & _
                            " currencycode," & _
                            " accountcode," & _
                            " productname," & _
                            " cardtype" & _
                            " from mastercardaccounts "
            ' A failure is wrapped under the name GetList with this class's module name.
            GetList = OpenDataTable(SQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
