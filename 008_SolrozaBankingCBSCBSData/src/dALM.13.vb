' Builds rows of an ALM report from account-range mappings by turning each mapping into bucketed
' balance amounts. getAutoEntry reads the mapping rows for one report number and has
' ProcAcNoString turn each row's AcNo text into a SQL range predicate. It then sums the matching
' closing balances for branch 9999 on the report date and spreads that sum across maturity buckets
' by the row's percentages. Finally it appends and saves one almreport row per mapping row.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Partial Public Class dALM
	Inherits DataCommon
	
	''' <summary>
	''' Mapping rows are taken with entryflag 3 and a basetype other than 4, 5, 6 and 7, in almno
	''' order. The function returns True when no mapping row matches or when every row has been
	''' saved, and False as soon as UpdateDataTable reports a failure.
	''' </summary>
	Private Function getAutoEntry(ByVal varALMRepDate As Object, ByVal varRepDate As Object, ByVal ALMRepNo As Integer) As Boolean
		Dim varML As Decimal
		Dim varML_16to30 As Decimal
		Dim varML_2To3 As Decimal
		Dim varML_31to60 As Decimal
		Dim varML_3To4 As Decimal
		Dim varML_4To5 As Decimal
		Dim varML_61to90 As Decimal
		Dim varML_91to180 As Decimal
		Dim varMLAbove5Yrs As Decimal
		Dim varMLQ1to2Yr As Decimal
		Dim varMLup14Days As Decimal
		Dim rsALMMaster As DataTable
		Dim rsALMNosMaster As System.Data.DataRow
		Dim rsResultset As System.Data.DataTable
		Dim rsALMRep As System.Data.DataTable
		Dim rsALmRepNew As System.Data.DataRow
		Dim varSqlStmt As String
		Dim AccountString As String
		Dim GetAcNoString As String
		Try
			rsALMMaster = New DataTable
			rsALMRep = New DataTable
			
			varSqlStmt = dbHelper.GetSelectQuery("almmastermaping") & " where entryflag =3 and basetype not in(6,5,4,7) AND ALMREPNO =" & ALMRepNo & " order by almno "
			'RND is not mapped for ALM
			rsALMMaster = OpenDataTable(varSqlStmt, rsALMMaster, TableName, True)
			If rsALMMaster.Rows.Count <= 0 Then
				getAutoEntry = True
				Exit Function
			End If
			' The existing almreport rows for this report number are loaded, so new rows are
			' appended to the same table that UpdateDataTable later receives.
			varSqlStmt = dbHelper.GetSelectQuery("almreport") & " WHERE ALMREPNO =" & ALMRepNo & " order by almno "
			rsALMRep = OpenDataTable(varSqlStmt, rsALMRep, "almreport", True)
			For Each rsALMNosMaster In rsALMMaster.Rows
				
				AccountString = CStr(rsALMNosMaster.Item("AcNo"))
				' GetAcNoString is spliced into the WHERE clause unquoted. Its C.acno refers to
				' BALANCES when both dates match, and to ACCOUNTMASTER joined to BALANCES on ACNO
				' otherwise.
				GetAcNoString = ProcAcNoString(AccountString)
				rsResultset = New DataTable
				If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
					' Both branches read balances dated varALMRepDate; varRepDate only decides
					' whether ACCOUNTMASTER is joined in. The sum falls back to 0 through nvl or
					' isnull when no balance matches.
					If CDate(varALMRepDate) = CDate(varRepDate) Then
						varSqlStmt = "select nvl(sum(c.closingbalance),0) from balances C WHERE " & GetAcNoString & " and C.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 "
					Else
						varSqlStmt = " select nvl(sum(a.closingbalance),0) from ACCOUNTMASTER C,BALANCES A WHERE A.ACNO =C.ACNO AND " & GetAcNoString & " and A.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and a.branchcode =9999 "
					End If
				ElseIf DBType = EnumClass.DataBaseTypeEnum.Sqlserver Then
					If CDate(varALMRepDate) = CDate(varRepDate) Then
						varSqlStmt = "select isnull(sum(c.closingbalance),0) from balances C WHERE " & GetAcNoString & " and C.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 "
					Else
						varSqlStmt = " select isnull(sum(a.closingbalance),0) from ACCOUNTMASTER C,BALANCES A WHERE A.ACNO =C.ACNO AND " & GetAcNoString & " and A.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and a.branchcode =9999 "
					End If
				ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
					If CDate(varALMRepDate) = CDate(varRepDate) Then
						varSqlStmt = "select isnull(sum(c.closingbalance),0) from balances C WHERE " & GetAcNoString & " and C.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and c.branchcode =9999 "
					Else
						varSqlStmt = " select isnull(sum(a.closingbalance),0) from ACCOUNTMASTER C,BALANCES A WHERE A.ACNO =C.ACNO AND " & GetAcNoString & " and A.trndate ='" & CDate(varALMRepDate).ToString(SQLDATEFORMAT(False)) & "' and a.branchcode =9999 "
					End If
				End If
				varSqlStmt = ReplaceIsNull(varSqlStmt)
				rsResultset = OpenDataTable(varSqlStmt, rsResultset, TableName, True)
				' A SUM without GROUP BY returns one row. Each bucket gets the absolute balance
				' times that bucket's percentage, divided by 100 and then by 100000; a percentage
				' of zero or less gives 0. Example: a sum of -2,500,000 with b16_30 = 40 gives
				' 2,500,000 * 40 / 100 / 100000 = 10.
				If rsResultset.Rows.Count > 0 Then
					
					' The mapping column b1_15 is written to the report column b0_15.
					If rsALMNosMaster.Item("b1_15") > 0 Then
						varML = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b1_15") / 100) / 100000
					Else
						varML = 0
					End If
					If rsALMNosMaster.Item("b16_30") > 0 Then
						varML_16to30 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b16_30") / 100) / 100000
					Else
						varML_16to30 = 0
					End If
					If rsALMNosMaster.Item("b31_60") > 0 Then
						varML_31to60 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b31_60") / 100) / 100000
					Else
						varML_31to60 = 0
					End If
					If rsALMNosMaster.Item("b61_90") > 0 Then
						varML_61to90 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b61_90") / 100) / 100000
					Else
						varML_61to90 = 0
					End If
					If rsALMNosMaster.Item("b91_180") > 0 Then
						varML_91to180 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b91_180") / 100) / 100000
					Else
						varML_91to180 = 0
					End If
					' From here the variable names do not match the columns: each variable is
					' written to the report column of the same name as the mapping column it was
					' read from.
					If rsALMNosMaster.Item("b181_365") > 0 Then
						varMLQ1to2Yr = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b181_365") / 100) / 100000
					Else
						varMLQ1to2Yr = 0
					End If
					If rsALMNosMaster.Item("b1_2") > 0 Then
						varML_2To3 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b1_2") / 100) / 100000
					Else
						varML_2To3 = 0
					End If
					If rsALMNosMaster.Item("b2_3") > 0 Then
						varML_3To4 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b2_3") / 100) / 100000
					Else
						varML_3To4 = 0
					End If
					If rsALMNosMaster.Item("b3_4") > 0 Then
						varML_4To5 = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b3_4") / 100) / 100000
					Else
						varML_4To5 = 0
					End If
					If rsALMNosMaster.Item("b4_5") > 0 Then
						varMLup14Days = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b4_5") / 100) / 100000
					Else
						varMLup14Days = 0
					End If
					If rsALMNosMaster.Item("b5above") > 0 Then
						varMLAbove5Yrs = (Math.Abs(rsResultset.Rows(0).Item(0)) * rsALMNosMaster.Item("b5above") / 100) / 100000
					Else
						varMLAbove5Yrs = 0
					End If
				End If
				' Each mapping row yields one report row keyed by its ALMNo and the report number.
				rsALmRepNew = rsALMRep.NewRow
				rsALmRepNew.Item("ALMNo") = CInt(rsALMNosMaster.Item("ALMNo"))
				rsALmRepNew.Item("ALMRepNo") = Val(CStr(ALMRepNo))
				rsALmRepNew.Item("Description") = rsALMNosMaster.Item("Description")
				rsALmRepNew.Item("b0_15") = varML
				rsALmRepNew.Item("b16_30") = varML_16to30
				rsALmRepNew.Item("b31_60") = varML_31to60
				rsALmRepNew.Item("b61_90") = varML_61to90
				rsALmRepNew.Item("b91_180") = varML_91to180
				rsALmRepNew.Item("b181_365") = varMLQ1to2Yr
				rsALmRepNew.Item("b1_2") = varML_2To3
				rsALmRepNew.Item("b2_3") = varML_3To4
				rsALmRepNew.Item("b3_4") = varML_4To5
				rsALmRepNew.Item("b4_5") = varMLup14Days
				rsALmRepNew.Item("b5above") = varMLAbove5Yrs
				rsALMRep.Rows.Add(rsALmRepNew)
				' The table is saved after every added row. On failure the function exits with its
				' default False, and later mapping rows are not processed.
				If UpdateDataTable(rsALMRep, True) = False Then Exit Function
			Next
			
			getAutoEntry = True
			rsALMMaster = Nothing
			rsResultset = Nothing
			rsALMRep = Nothing
			Exit Function
		Catch ex As Exception
			' Any exception is passed to LANVOVEXError with this method's name, and the object it
			' returns is thrown.
			Throw LANVOVEXError(ex, "getAutoEntry", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Turns AcNo text of the form from:to;from:to; into a parenthesised OR of C.acno BETWEEN
	''' ranges. Example: 100:199;300:399; splits into three parts, the last one empty, so the loop
	''' covers indexes 0 and 1 and yields ( C.acno between 100 and 199 or C.acno between 300 and
	''' 399).
	''' </summary>
	Private Function ProcAcNoString(ByVal strAcNo As String) As String
		Dim vntOtherSpecExcluded, vntDemandDepSpecExcluded As Object
		Dim varInt As Short
		Dim vntTotalString As String
		Try
			vntTotalString = ""
			vntOtherSpecExcluded = Split(strAcNo, ";")
			' The loop stops one short of the last part, so any text after the final ';' is
			' ignored. Text with no ';' at all gives UBound 0, no iterations and an empty result.
			For varInt = 0 To UBound(vntOtherSpecExcluded) - 1
				vntDemandDepSpecExcluded = Split(vntOtherSpecExcluded(varInt), ":")
				If varInt = 0 Then
					vntTotalString = vntTotalString & " "
					vntTotalString = vntTotalString & "("
					' Each segment must hold a ':' or indexing the second part throws, which is
					' rethrown through LANVOVEXError.
					vntTotalString = vntTotalString & " C.acno between " & vntDemandDepSpecExcluded(0) & " and " & vntDemandDepSpecExcluded(1)
				Else
					vntTotalString = vntTotalString & " or C.acno between " & vntDemandDepSpecExcluded(0) & " and " & vntDemandDepSpecExcluded(1)
				End If
			Next
			' The closing parenthesis is added only when the loop has run and opened one.
			If UBound(vntOtherSpecExcluded) - 1 >= 0 Then
				vntTotalString = vntTotalString & ")"
			End If
			Return vntTotalString
		Catch ex As Exception
			Throw LANVOVEXError(ex, "ProcAcNoString", gModuleName, True)
		Finally
			vntOtherSpecExcluded = Nothing
			vntDemandDepSpecExcluded = Nothing
		End Try
	End Function
End Class
