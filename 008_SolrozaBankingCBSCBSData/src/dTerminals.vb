' Reads and writes rows of the terminals table, building SQL text that differs between Oracle and
' other database types (rownum against top 1, nvl against isnull, sysdate against getdate). Reads
' go through OpenDataTable and ExecuteScalar, plain writes through ExecuteQuery, and row-based
' saves through InsertUpdateRecord, which can assign codes before calling UpdateDataTable.
' GetTerminalNo ties these together: it looks up a terminal by node address, reads the
' StaticTerminals bank parameter, and may add or re-attach a row and save it through
' InsertUpdateRecord. Login and logout state kept on a terminal row by UpdateUserForTerminal is
' what GetBusyTerminalsList later joins on. Every method wraps its errors with LANVOVEXError and
' rethrows them.
Imports System
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb


''' <summary>
''' Declares no fields besides the two constants below, so its methods can be called in any order.
''' </summary>
Public Class dTerminals
    Inherits DataCommon

#Region "Class Members"
    ''' <summary>
    ''' Passed as the module argument to each LANVOVEXError call in this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTerminals"
    ''' <summary>
    ''' Given to dbHelper.GetFieldNames for the column list and to OpenDataTable as the result's
    ''' table name; the SQL text spells the table out itself, so changing this constant alone does
    ''' not change which table is queried.
    ''' </summary>
    Private Const TableName As String = "terminals"

#End Region

	''' <summary>
	''' Returns at most one terminal row for the code, or runs the caller's own SQL when sQuery is
	''' given, in which case TerminalID and blnForInsert are ignored. With blnForInsert False, rows
	''' with status 9 are excluded while a null status counts as 0 and is kept; with True, any
	''' status matches.
	''' </summary>
	Public Function GetRecord(ByVal TerminalID As Integer, Optional ByRef sQuery As Object = Nothing, Optional ByVal blnForInsert As Boolean = False) As DataTable
		Dim sSQL As String
		Try

            If IsNothing(sQuery) Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    If blnForInsert = True Then
                        sSQL = "select " & dbHelper.GetFieldNames(TableName) & " from terminals where code = " & TerminalID & "  and rownum=1 order by code"
                    Else
                        sSQL = "select " & dbHelper.GetFieldNames(TableName) & " from terminals where code = " & TerminalID & " and nvl(status,0) <> 9" & " and rownum=1 order by code"
                    End If
                Else
                    If blnForInsert = True Then
                        sSQL = "select top 1 " & dbHelper.GetFieldNames(TableName) & " from terminals where code = " & TerminalID & "  order by code"
                    Else
                        sSQL = "select top 1 " & dbHelper.GetFieldNames(TableName) & " from terminals where code = " & TerminalID & " and isnull(status,0) <> 9  order by code"
                    End If
                End If
            Else

                ' The caller's statement is run as given, with no terminal or status filter added.
                sSQL = CStr(sQuery)
			End If

			Return OpenDataTable(sSQL, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
		End Try
	End Function

    ''' <summary>
    ''' Resolves the terminal number for a node address and returns 0 when none can be given. NodeId
    ''' and lngBranchCode are ByRef but only read. When StaticTerminals is 1, only an attached row
    ''' is returned directly, and new rows are made only for an almost empty table and branch 9999;
    ''' otherwise any unknown node gets a new row saved through InsertUpdateRecord.
    ''' </summary>
    Public Function GetTerminalNo(ByRef NodeId As String, ByRef lngBranchCode As Integer, Optional ByVal intUserCode As Integer = 0, Optional ByVal blnFromPageLoad As Boolean = False, Optional ByVal intBranchcode As Integer = 0) As Short
        Dim sSQL As String
        Dim sValue As Object
        Dim rs As New DataTable
        ' Code forced onto a new row (1 or 2); 0 leaves the code to the existing row or to
        ' InsertUpdateRecord.
        Dim NewTerminalNo As Byte
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Single quotes in NodeId are doubled so the address stays inside the SQL string
                ' literal.
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " From terminals Where NodeAddress='" & Replace(NodeId, "'", "''") & "' AND rownum=1 order by code"
            Else
                sSQL = "Select top 1 " & dbHelper.GetFieldNames(TableName) & " From terminals Where NodeAddress='" & Replace(NodeId, "'", "''") & "' order by code"
            End If
            rs = OpenDataTable(sSQL, TableName, True)

            ' Concatenating with an empty string turns Nothing or DBNull into text that Val reads
            ' as 0, so a missing parameter behaves like StaticTerminals off.
            sValue = ExecuteScalar("Select StaticTerminals From BankParameters", True)
            If Val(sValue & "") = 1 Then
                ' Static mode: a matching row is returned at once only when Attached is 1; an
                ' unattached match falls through to the count check.
                If rs.Rows.Count = 1 Then
                    If Val(rs.Rows(0).Item("Attached").ToString) = 1 Then
                        Return CType(rs.Rows(0).Item("Code"), Short)
                    End If
                End If

                ' The total number of terminals decides whether one may be created: with 0 or 1
                ' rows only a call with intBranchcode 9999 may add one, and the forced code is the
                ' count plus one, e.g. an empty table gives code 1. The saved row takes its branch
                ' from lngBranchCode, not intBranchcode.
                sValue = ExecuteScalar("Select Count(Code) From terminals", True)
                Select Case Val(sValue & "")
                    Case 0
                        If intBranchcode = 9999 Then
                            NewTerminalNo = 1
                            rs.Rows.Add()
                        Else
                            Return 0
                        End If
                    ' With one terminal in the table and this node already matching it, nothing is
                    ' added and control falls to the block below, which re-attaches and overwrites
                    ' that existing row.
                    Case 1
                        If rs.Rows.Count = 0 Then
                            If intBranchcode = 9999 Then
                                NewTerminalNo = 2
                                rs.Rows.Add()
                            Else
                                Return 0
                            End If
                        End If
                    ' With two or more terminals nothing is created or re-attached: an unknown
                    ' node gets 0 and a known but unattached node gets its existing code.
                    Case Else
                        If rs.Rows.Count = 0 Then
                            Return 0
                        End If
                        Return CType(rs.Rows(0).Item("Code"), Short)
                End Select

                ' A page-load call only reports: it returns 0 without saving, even if a row was
                ' added in memory above.
                If blnFromPageLoad = False Then
                    If NewTerminalNo <> 0 Then
                        ' Only new rows get the forced code; a re-attached row keeps its own.
                        rs.Rows(0)("code") = NewTerminalNo
                    End If
                    rs.Rows(0)("Attached") = 1
                    rs.Rows(0)("BranchCode") = lngBranchCode
                    rs.Rows(0)("NodeAddress") = NodeId
                    rs.Rows(0)("levelid") = 1
                    rs.Rows(0)("Authorised") = 1
                    rs.Rows(0)("Status") = 0
                    rs.Rows(0)("usercode1") = intUserCode

                    ' InsertUpdateRecord replaces the code set above only when
                    ' dBankParameters.IsStaticTerminals returns False.
                    InsertUpdateRecord(rs)
                    Return CType(rs.Rows(0).Item("Code"), Short)
                Else
                    Return 0
                End If
            Else
                ' Dynamic mode: an unknown node always gets a new attached row at level 1 with its
                ' code assigned in InsertUpdateRecord; Authorised, Status and usercode1 are not
                ' set here, and blnFromPageLoad and intBranchcode have no effect.
                If rs.Rows.Count = 0 Then
                    rs.Rows.Add()
                    rs.Rows(0)("BranchCode") = lngBranchCode
                    rs.Rows(0)("NodeAddress") = NodeId
                    rs.Rows(0)("Attached") = 1
                    rs.Rows(0)("levelid") = 1
                    If InsertUpdateRecord(rs) = True Then
                        Return CType(rs.Rows(0).Item("Code"), Short)
                    End If
                Else
                    Return CType(rs.Rows(0).Item("Code"), Short)
                End If
            End If

            ' Reached only when the dynamic-mode save reports False.
            Return 0

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTerminalNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves all pending changes in rs through UpdateDataTable and returns its result. When static
    ''' terminals are off, each Added row first gets a code from GetNextCodeNo, so callers need not
    ''' set one. A primary-key clash is retried up to five times (six tries in all), drawing fresh
    ''' codes each pass when static terminals are off; any other error, or a sixth clash, is wrapped
    ''' and rethrown.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

		' Number of clashes retried so far; once it reaches 5 the next clash is thrown.
		Dim intRetryCount As Short = 0
		Do While True
			Try
                'Instantiating Static Terminal Functionality of Bank Parameters
                'NOTE : CAUTION ** When you make any Changes to Any Functions Please Change the Same and check the Database Versioning Table
                Dim objBankParameters As New dBankParameters
                If objBankParameters.IsStaticTerminals() = False Then
                    For Row As Short = 0 To rs.Rows.Count - 1
                        If rs.Rows(Row).RowState = DataRowState.Added Then
                            rs.Rows(Row)("Code") = GetNextCodeNo("Terminals")
                        End If
                    Next
                End If

                Return UpdateDataTable(rs, True)
			Catch exDbLock As Exception

				' A clash is recognised only by this text in the upper-cased message, so a message
				' worded differently is thrown at once without retry.
				If InStr(exDbLock.Message.ToUpper, "VIOLATION OF PRIMARY KEY") > 0 And intRetryCount < 5 Then
					intRetryCount += 1
				Else
					Throw LANVOVEXError(exDbLock, "InsertUpdateRecord", gModuleName, True)
				End If
			End Try
		Loop
    End Function

    ''' <summary>
    ''' Returns the count produced by the CountTotalTerminals stored procedure. On Oracle the
    ''' parameter list is read from the database; elsewhere a return-value parameter and an Int16
    ''' output parameter are added by hand and the output is read.
    ''' </summary>
    Public Function CountTotalTerminals() As Short
        Dim cmd As Common.DbCommand = getConnObj().CreateCommand
        Try
            With cmd
                .Connection = getConnObj()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "CountTotalTerminals"
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Reading Parameters(0) afterwards relies on the count being the procedure's
                    ' first parameter.
                    OracleClient.OracleCommandBuilder.DeriveParameters(cmd)
                    .Parameters(0).Value = 0
                    .ExecuteNonQuery()
                    Return CType(.Parameters(0).Value, Short)
                Else
                    ' The return value, then the count the procedure hands back.
                    .Parameters.Add(GetDBParameter(cmd, "@RETURN_VALUE", System.Data.DbType.Int32, 0, ParameterDirection.ReturnValue))
                    .Parameters.Add(GetDBParameter(cmd, "@TotalTerminals", System.Data.DbType.Int16, 0, ParameterDirection.Output))
                    ' Index 1 is @TotalTerminals because the return-value parameter was added
                    ' first.
                    .Parameters(1).Value = 0
                    .ExecuteNonQuery()
                    Return CType(.Parameters(1).Value, Short)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TotalTerminals", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns terminal codes in code order: ListTp 1 lists all terminals, ListTp 2 only those with
    ''' attached=0, and a BranchID above 0 narrows either list to that branch.
    ''' </summary>
    Public Function GetList(ByVal ListTp As Short, ByVal BranchID As Integer) As DataTable
        Dim strQry As String = ""
        Try
            If ListTp = 1 Then 'Only Master columns
                strQry = "select code from terminals"
            ElseIf ListTp = 2 Then 'Only unattched terminals
                strQry = "select code from terminals where attached=0 "
            End If

            ' The branch filter joins with "and" or "where" depending on whether ListTp 2 already
            ' opened a where clause, e.g. ListTp 1 with BranchID 5 gives select code from
            ' terminals where branchcode=5 order by code.
            If BranchID > 0 Then
                If ListTp = 2 Then
                    strQry = strQry & " and branchcode=" & BranchID
                ElseIf ListTp = 1 Then 'Only for pick
                    strQry = strQry & " where branchcode=" & BranchID
                End If
            End If
            strQry = strQry & " order by code"
            Return OpenDataTable(strQry, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

	''' <summary>
	''' Returns all columns of the terminals in BranchID whose cashiernumber is CashierNo, with no
	''' row limit; both arguments are ByRef but only read.
	''' </summary>
	Public Function GetNodeFromCashierNo(ByRef BranchID As Integer, ByRef CashierNo As Integer) As DataTable

		Dim sSQLString As String

		Try
            sSQLString = "select " & dbHelper.GetFieldNames(TableName) & " from terminals where branchcode=" & BranchID & " and cashiernumber=" & CashierNo
			Return OpenDataTable(sSQLString, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetNodeFromCashierNo", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Returns the CashierType of the first matching terminal, or 0 when none matches or the value
	''' is null; the result is set through the function name, so the default 0 is in place before
	''' the row is checked.
	''' </summary>
	Public Function GetCashierTypeByCashierNo(ByVal iBranchId As Integer, ByVal lgCashierNo As Integer) As Short
		Try
			Dim rs As DataTable
            Dim strQuery As String
            strQuery = "select  cashiertype from terminals where branchcode=" & iBranchId & " and cashiernumber=" & lgCashierNo
            rs = OpenDataTable(strQuery, TableName, True)
			GetCashierTypeByCashierNo = 0
			If rs.Rows.Count > 0 Then
                If Not IsDBNull(rs.Rows(0).Item("CashierType")) Then
                    GetCashierTypeByCashierNo = CType(rs.Rows(0).Item("CashierType"), Short)
                End If
            End If
		Catch Exc As Exception
			Throw LANVOVEXError(Exc, "GetCashierTypeByCashierNo", gModuleName, True)
		End Try
	End Function

	''' <summary>
	''' Lists users with the terminal each occupies, leaving out the caller's own terminal
	''' pOwnTermID. The left join on t.userid keeps users with no terminal, and the where clause
	''' keeps rows that have a terminal or whose user is logged in. Branch comes from the terminal,
	''' falling back to the user's branch when the terminal's is null or 0.
	''' </summary>
	Public Function GetBusyTerminalsList(ByVal pOwnTermID As Short, Optional ByVal iBranchId As Object = Nothing) As DataTable

		Try
			Dim strSQLString As String

            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                strSQLString = "select u.code as UID,t.code as TermNo,u.name,case isnull(t.branchcode,0) when 0 then u.branchcode else t.branchcode end  branchcode,t.nodeaddress,t.functionid,u.alphacode from  Users U left outer join terminals T on u.code = t.userid and t.code <> " & pOwnTermID
            Else
                ' On Oracle UID is quoted because it is a reserved pseudocolumn there.
                strSQLString = "select u.code as ""UID"",t.code as TermNo,u.name,case nvl(t.branchcode,0) when 0 then u.branchcode else t.branchcode end  branchcode,t.nodeaddress,t.functionid,u.alphacode from Users U left outer join terminals T on u.code = t.userid and t.code <> " & pOwnTermID
            End If
            strSQLString = strSQLString & " where (t.userid is not null or u.loggedin=1) "

            ' iBranchId is an Object so that Nothing can mean no branch; a given branch matches
            ' either the terminal's or the user's branch code.
            If Not IsNothing(iBranchId) Then
                strSQLString = strSQLString & " and (t.BranchCode = " & iBranchId & " or " & "u.BranchCode = " & iBranchId & ") "
            Else
                'for Head Office Creating
                strSQLString = strSQLString & " and (t.BranchCode is null or t.BranchCode <> 9999) "
            End If

	strSQLString = strSQLString & " order by t.BranchCode,t.code"


			Return OpenDataTable(strSQLString, TableName, True)

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetBusyTerminalsList", gModuleName, True)
		End Try

	End Function

    ''' <summary>
    ''' Returns the branch's terminals with a cashier number above 0, led by a column that joins the
    ''' number and a label for CashierType, e.g. number 3 with type 5 gives 3-Teller. Types outside
    ''' 1 to 6 give a null label; with + the whole column becomes null, while Oracle's || keeps the
    ''' number and hyphen. str pads the number, which ltrim removes.
    ''' </summary>
    Public Function GetCashierList(ByVal pBranchCode As Integer) As DataTable

        Dim strQuery As String = ""
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                strQuery = "Select ltrim(str(CashierNumber)) + '-' + Case CashierType When 1 Then 'Head Cashier' When 2 Then 'Receiving' When 3 Then 'Paying' When 4 Then 'Receiving And Paying' When 5 Then 'Teller' When 6 Then 'Rec-Pay & Teller' End,CashierNumber,CashierType From terminals Where CashierNumber>0 And BranchCode=" & pBranchCode & " Order By CashierNumber"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = " Select CashierNumber || '-' || decode(CashierType,1,'Head Cashier',2,'Receiving',3, 'Paying' , 4 , 'Receiving And Paying',5 ,'Teller', 6,'Rec-Pay' || ' & ' || 'Teller') as CashierType, CashierNumber,CashierType From terminals Where CashierNumber>0 And BranchCode=" & pBranchCode & " Order By CashierNumber"
            Else
                ' Database types other than SQL Server and Oracle use the same text as SQL Server.
                strQuery = "Select ltrim(str(CashierNumber)) + '-' + Case CashierType When 1 Then 'Head Cashier' When 2 Then 'Receiving' When 3 Then 'Paying' When 4 Then 'Receiving And Paying' When 5 Then 'Teller' When 6 Then 'Rec-Pay & Teller' End,CashierNumber,CashierType From terminals Where CashierNumber>0 And BranchCode=" & pBranchCode & " Order By CashierNumber"
            End If

            Return OpenDataTable(strQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashierList", gModuleName, True)
        End Try
    End Function

	''' <summary>
	''' Returns the terminal's currency code, or an empty string when the terminal is missing or its
	''' code is null.
	''' </summary>
	Public Function GetTerminalCurrencyCode(ByVal pTerminalId As Integer) As String
		Dim retsult As String
		Dim rs As New DataTable

		Try
			Dim strQuery As String = "select currencycode from terminals where code=" & pTerminalId
			rs = OpenDataTable(strQuery, TableName, True)

			If rs.Rows.Count > 0 Then
				' IIf evaluates both arguments, which does not throw here because reading a DBNull
				' item is allowed; the chosen value is converted to String on assignment.
				retsult = IIf(IsDBNull(rs.Rows(0).Item("currencycode")), "", rs.Rows(0).Item("currencycode"))
			Else
				retsult = ""
			End If


		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetTerminalCurrencyCode", gModuleName, True)
		End Try
		Return retsult
	End Function

	''' <summary>
	''' True when at least one terminal has this code; the Object from ExecuteScalar is compared
	''' with 0 through late binding.
	''' </summary>
	Public Function IsTerminalExists(ByVal intTerminalNumber As Integer) As Boolean

		Try
            Return IIf(ExecuteScalar("select count(*) from terminals where code= " & intTerminalNumber, True) > 0, True, False)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTerminalExists", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the terminal number in the user's newest loginlog entry, the one with the highest
    ''' Auto, with a null terminal number turned into 0 by the function name from GetIsNullForSQL.
    ''' </summary>
    Public Function GetLastLoggedInUser(ByVal userid As Integer) As Integer
        'Implementation of Mask Terminals
        Try
            Return ExecuteScalar("select " & GetIsNullForSQL() & "(terminalno,0) from loginlog where auto =(select max(Auto) from LoginLog where userid=" & userid & ")", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastLoggedInUser", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' On login stores pUserid, stamps the database's current time as login time and clears logout
    ''' time; on logout clears user and login time and stamps logout time, ignoring pUserid. Returns
    ''' True, since any failure is thrown instead.
    ''' </summary>
    Public Function UpdateUserForTerminal(ByVal pUserid As Integer, ByVal pNodeId As Short, ByVal pIsForLogin As Boolean) As Boolean
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                If pIsForLogin Then
                    ExecuteQuery("update terminals set userid = " & pUserid & ",logintime =sysdate,logouttime = null where code = " & pNodeId, True, 180)
                Else
                    ExecuteQuery("update terminals set userid = null,logintime =null,logouttime = sysdate where code = " & pNodeId, True, 180)
                End If
            Else
                If pIsForLogin Then
                    ExecuteQuery("update terminals set userid = " & pUserid & ",logintime =getdate(),logouttime = null where code = " & pNodeId, True, 180)
                Else
                    ExecuteQuery("update terminals set userid = null,logintime =null,logouttime = getdate() where code = " & pNodeId, True, 180)
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateUserForTerminal", gModuleName, True)
        End Try
    End Function

	''' <summary>
	''' Overwrites branch, currency, MAC auto number and MAC address of one terminal in a single
	''' UPDATE; omitted optional arguments write 0 and an empty string, so existing MAC values are
	''' replaced, not kept.
	''' </summary>
	Public Function UpdateBrCodeCurrinTerminal(ByVal TerminalNumber As Integer, ByVal pBranchCode As Integer, ByVal pCurrCode As String, Optional ByVal intMacAuto As Integer = 0, Optional ByVal strMACAddress As String = "") As Boolean

		Try

            ExecuteQuery("UPDATE TERMINALS SET " & "BRANCHCODE = " & pBranchCode & ", " & "CURRENCYCODE = '" & Replace(pCurrCode, "'", "''") & "'," & "MACAUTO = " & intMacAuto & "," & "MACADDRESS ='" & Replace(strMACAddress, "'", "''") & "' " & " WHERE CODE =" & TerminalNumber, True, 180)

            Return True

        Catch ex As Exception
			Throw LANVOVEXError(ex, "UpdateBrCodeCurrinTerminal", gModuleName, True)
		End Try

	End Function


	''' <summary>
	''' True when another attached terminal, one whose code differs from intTerminalNumber, already
	''' uses this trimmed node address, e.g. terminal 4 asking about an address held only by itself
	''' gets False. Nothing or DBNull from the scalar counts as False.
	''' </summary>
	Public Function IsTerminalExistWithIP(ByVal strClientIP As String, ByVal intTerminalNumber As Integer) As Boolean
		Try
			Dim objTreminal As Object
			objTreminal = ExecuteScalar("Select count(*)  From terminals where code <>  " & intTerminalNumber & " and NODEADDRESS ='" & Replace(strClientIP.ToString.Trim, "'", "''") & "' and ATTACHED =1", True)
			If IsNothing(objTreminal) = True OrElse IsDBNull(objTreminal) = True Then
				Return False
			Else
				If CShort(objTreminal) > 0 Then
					Return True
				Else

					Return False
				End If
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsTerminalExistWithIP", gModuleName, True)
		Finally
		End Try
	End Function

	''' <summary>
	''' True when an attached terminal has both this node address and this MAC address, both
	''' trimmed; no terminal code is excluded here.
	''' </summary>
	Public Function IsTerminalExistWithIPAndMacAdd(ByVal strClientIP As String, ByVal strMACAddress As String) As Boolean
		Try
			Dim objTreminal As Object
            objTreminal = ExecuteScalar("Select count(*)  From terminals where NODEADDRESS ='" & Replace(strClientIP.ToString.Trim, "'", "''") & "' and MACADDRESS ='" & Replace(strMACAddress.Trim, "'", "''") & "' and ATTACHED =1", True)
			If IsNothing(objTreminal) = True OrElse IsDBNull(objTreminal) = True Then
				Return False
			Else
				If CShort(objTreminal) > 0 Then
					Return True
				Else

					Return False
				End If
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsTerminalExistWithIP", gModuleName, True)
		Finally
		End Try
	End Function

	''' <summary>
	''' True when any attached terminal has this trimmed MAC address.
	''' </summary>
	Public Function IsTerminalExistWithMacAdd(ByVal strMACAddress As String) As Boolean
		Try
			Dim objTreminal As Object
            objTreminal = ExecuteScalar("Select count(*)  From terminals where MACADDRESS ='" & Replace(strMACAddress.Trim, "'", "''") & "' and ATTACHED =1", True)
			If IsNothing(objTreminal) = True OrElse IsDBNull(objTreminal) = True Then
				Return False
			Else
				If CShort(objTreminal) > 0 Then
					Return True
				Else

					Return False
				End If
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsTerminalExistWithMacAdd", gModuleName, True)
		Finally
		End Try
	End Function

    ''' <summary>
    ''' True when the terminal with this code is attached and the user appears in any of usercode1
    ''' to usercode10; GetTerminalNo fills only usercode1 when it registers a terminal in static
    ''' mode.
    ''' </summary>
    Public Function IsUserMappedWithTerminal(ByVal lngTerminalNumber As Long, ByVal intUsercode As Integer) As Boolean
        Try

            'to check if the user is already mapped with the terminal
            Dim objTreminal As Object
            objTreminal = ExecuteScalar("Select count(*)  From terminals where code = " & lngTerminalNumber & " and (usercode1 = " & intUsercode & " or usercode2 = " & intUsercode & "  " & _
                                            "or usercode3 = " & intUsercode & " or usercode4 = " & intUsercode & " or usercode5 = " & intUsercode & " or usercode6 = " & intUsercode & " " & _
                                            "or usercode7 = " & intUsercode & " or usercode8 = " & intUsercode & " or usercode9 = " & intUsercode & " or usercode10 = " & intUsercode & ") and ATTACHED =1", True)

            If IsNothing(objTreminal) = True OrElse IsDBNull(objTreminal) = True Then
                Return False
            Else
                If CShort(objTreminal) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsUserMappedWithTerminal", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Left joins keep terminals with no attaching user or unknown branch, leaving opr and name
    ''' null. The status filter has no null fallback, unlike GetRecord, so rows with a null status
    ''' are left out as well as those with status 9.
    ''' </summary>
    Public Function getListforTerminalInsert() As DataTable
        'this procedure is to fill the datagrid in the terminal insertion page
        Try
            Dim strQuery As String

            strQuery = " select t.branchcode,b.name,t.code,t.nodeaddress,t.macaddress,t.attached,u.alphacode as opr ,t.authorised " & _
                       "from terminals t left outer join users u on t.attachedby =u.code " & _
                       " left outer join branchmaster b on t.branchcode=b.code " & _
                       " where status <> 9 order by code"

            Return OpenDataTable(strQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getListforTerminalInsert", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Deletes every terminal whose code is not produced by strSelect, a list or subquery placed
    ''' inside not in ( ), then logs the time, the counts after and before, intOpr and the delete
    ''' text in terminalbackupdtl. It returns False without deleting when that table already holds
    ''' any row. E.g. 10 terminals and strSelect 1,2,3 leave at most 3, logged as after 3 or fewer
    ''' and before 10.
    ''' </summary>
    Public Function UploadTerminalMst(ByVal strSelect As String, ByVal intOpr As Integer) As Boolean
        ' Upload the statement 
        Dim intCountBfr As Integer
        Dim intCountAfter As Integer
        Try


            If CInt(ExecuteScalar("select count(*) from terminalbackupdtl", True)) > 0 Then
                Return False
            End If
            intCountBfr = ExecuteScalar("select count(*) from terminals", True)
            ' From here strSelect holds the full delete statement, which is what the log row
            ' stores with quotes doubled.
            strSelect = "delete from terminals where code not in (" & strSelect & ")"


            ExecuteQuery(strSelect, True, 180)

            intCountAfter = ExecuteScalar("select count(*) from terminals", True)

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The insert names no columns, so it depends on terminalbackupdtl having exactly
                ' these five columns in this order.
                strSelect = "insert into terminalbackupdtl values((select sysdate from dual)," & intCountAfter & "," & intCountBfr & "," & intOpr & ",'" & Replace(strSelect, "'", "''") & "')"
            Else
                strSelect = "insert into terminalbackupdtl values(getdate()," & intCountAfter & "," & intCountBfr & "," & intOpr & ",'" & Replace(strSelect, "'", "''") & "')"
            End If
            ExecuteQuery(strSelect, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "uploadTerminalMst", gModuleName, True)
        End Try
    End Function

End Class
