' Reads and writes the BrGradeAcTypeCharges table, which links a branch grade, account type and
' currency to charge numbers with a pattern number, frequency and PL account number. Every method
' builds its SQL by string concatenation and runs it through the inherited OpenDataTable or
' ExecuteQuery. Failures are rethrown wrapped by LANVOVEXError with a method name and gModuleName.
' InsertUpdateRecord assigns the Auto key to new rows before saving, and CopyEntries relies on it
' to replace one grade, type and currency set with a copy of another. Currency codes are compared
' upper-cased, with single quotes doubled.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Transactions

Public Class dBrGradeAcTypeCharges
	Inherits DataCommon
	
	''' <summary>
	''' Table name passed to the select-query builder, OpenDataTable and GetNextAutoNo; several
	''' queries below spell the table name out instead.
	''' </summary>
	Private Const TableName As String = "BrGradeAcTypeCharges"
	
	' required for error handling
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBrGradeAcTypeCharges"
	
	''' <summary>
	''' Returns the rows for one grade and charge number, without a currency filter. sQuery is
	''' ByRef: when blank it is built here and handed back to the caller, and when not blank it is
	''' run as given and the three key arguments are ignored.
	''' </summary>
	Public Function GetRecord(ByVal pBrGradeId As Short, ByVal pAcType As Short, ByVal pChargesNo As Short, Optional ByRef sQuery As String = "") As DataTable
		Try
			'checking if string variable is blank.
			If sQuery.Trim = "" Then
				sQuery = dbHelper.GetSelectQuery(TableName) & " where BranchGrade = " & pBrGradeId & " and ChargesNo  = " & pChargesNo
				' An account type of 0 means no specific type, so it matches rows stored with 0 or
				' with NULL; any other value must match exactly.
				If pAcType = 0 Then
					sQuery = sQuery & " And (AcType=0 or AcType Is Null)"
				Else
					sQuery = sQuery & " And AcType=" & pAcType
				End If
			End If
			
			GetRecord = OpenDataTable(sQuery, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecord", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Looks up one row by the Auto key that InsertUpdateRecord assigns.
	''' </summary>
	Public Function GetRecordByAuto(ByVal pAuto As Integer) As DataTable
           Try
               Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " where auto=" & pAuto
               GetRecordByAuto = OpenDataTable(sQuery, TableName, True)

           Catch exc As Exception
               Throw LANVOVEXError(exc, "GetRecord", gModuleName, True)
           End Try
       End Function
	
	''' <summary>
	''' Unlike GetRecord, a type of 0 matches only rows stored as 0, not NULL, and currency is not
	''' filtered.
	''' </summary>
	Public Function GetRecordForBrGradeAcType(ByVal pBrGradeId As Short, ByVal pAcType As Short, Optional ByRef sQuery As String = "") As DataTable
		Try
			'checking if string variable is blank.
			If sQuery.Trim = "" Then
				sQuery = dbHelper.GetSelectQuery(TableName) & " where BranchGrade = " & pBrGradeId & " and AcType = " & pAcType
			End If
			
			GetRecordForBrGradeAcType = OpenDataTable(sQuery, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecordForBrGradeAcType", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Saves added, changed and deleted rows of dt in one UpdateDataTable call after numbering the
	''' added rows, and returns what UpdateDataTable returns.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		Try
			Dim dr As DataRow
			Dim nextAutoNo As Integer
			
			For Each dr In dt.Rows
				If dr.RowState = DataRowState.Added Then
					' The next number is fetched once, on the first added row, and then counted up
					' locally; if GetNextAutoNo returns 50 and three rows were added, they get 50,
					' 51 and 52. With no added rows no number is fetched.
					If nextAutoNo = 0 Then
						nextAutoNo = GetNextAutoNo(TableName)
					End If
					dr("Auto") = nextAutoNo
					nextAutoNo = nextAutoNo + 1
				End If
			Next dr
			
			InsertUpdateRecord = UpdateDataTable(dt, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName, True)
		End Try
	End Function
	
	
	''' <summary>
	''' Lists only the charges configured for this grade, type and currency, joined to ChargesMaster
	''' for the description and ordered by charge number.
	''' </summary>
	Public Function GetChosenChargesForBrGrAcType(ByVal pBranchGrade As Integer, ByVal pAcType As Integer, ByVal pCurrencyCode As String) As DataTable
		Try
			Dim sqlstr As String
			
			sqlstr = " Select a.chargesNo,b.Description, a.PatternNo,a.frequency,a.PLAcNo from BrGradeAcTypeCharges a, ChargesMaster b where BranchGrade = " & pBranchGrade & " and AcType = " & pAcType & " and UPPER(CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' and a.chargesno = b.chargesNo order by a.chargesNo "
			GetChosenChargesForBrGrAcType = OpenDataTable(sqlstr, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetChosenChargesForBrGrAcType", gModuleName, True)
		End Try
	End Function
	
	Public Function GetChargesForBrGrAcType(ByVal pBranchGrade As Integer, ByVal pAcType As Integer, ByVal pCurrencyCode As String) As DataTable
		Try
			Dim sqlstr As String
			
			' The right outer join keeps every ChargesMaster row. The grade, type and currency
			' conditions sit in the ON clause, so charges not configured still appear with
			' PatternNo, frequency, PLAcNo and Auto null; moving them to a WHERE clause would drop
			' those rows.
			sqlstr = _
"SELECT b.chargesNo,b.Description,a.PatternNo,a.frequency,a.PLAcNo,a.Auto" & _
" FROM BrGradeAcTypeCharges a RIGHT OUTER JOIN " & _
" ChargesMaster b ON b.ChargesNo=a.ChargesNo And a.BranchGrade = " & pBranchGrade & " AND AcType = " & pAcType & " AND UPPER(a.CurrencyCode)='" & pCurrencyCode.ToUpper.Replace("'", "''") & "' ORDER BY b.chargesNo "
			
			GetChargesForBrGrAcType = OpenDataTable(sqlstr, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetChargesForBrGrAcType", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' True when an Accounts row exists with this type, currency and account number; the number is
	''' compared as quoted text.
	''' </summary>
	Public Function IsValidAcNo(ByVal pAcType As Integer, ByVal pAcNo As Double, ByVal pCurrencyCode As String) As Boolean
		Try
			Dim rsTemp As New DataTable
			Dim sqlstr As String
			
			sqlstr = "Select Acno FROM Accounts  WHERE Actype = " & pAcType & " AND UPPER(CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "' AND Acno = '" & pAcNo & "'"
			
			rsTemp = OpenDataTable(sqlstr, TableName, True)
			
			If rsTemp.Rows.Count > 0 Then
				IsValidAcNo = True
			Else
				IsValidAcNo = False
			End If
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetChosenChargesForBrGrAcType", gModuleName, True)
		End Try
	End Function
	
	Public Function GetListForPatternNos() As DataTable
		Try
			Dim sqlstr As String
			
			' Distinct pattern numbers across all grades, types and currencies.
			sqlstr = " Select distinct patternno from BrGradeAcTypeCharges  "
			GetListForPatternNos = OpenDataTable(sqlstr, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetListForPatternNos", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Replaces the charges of the target grade, type and currency with copies of the source set's
	''' rows, and returns True.
	''' </summary>
	Public Function CopyEntries(ByVal pFromBrGrade As Short, ByVal pToBrGrade As Short, ByVal pFrmCurrency As String, ByVal pToCurrency As String, ByVal pFromAcType As Short, ByVal pToAcType As Short) As Boolean
		Dim rsOld, rsNew As New DataTable
		Dim rw, r2, r3 As DataRow
		Dim sqlstr As String
		
		sqlstr = dbHelper.GetSelectQuery("brgradeactypecharges") & " where BranchGrade = " & pFromBrGrade & " and AcType = " & pFromAcType & " and UPPER(CurrencyCode)='" & pFrmCurrency.ToUpper.Replace("'", "''") & "'"
		
		Try
			rsOld = OpenDataTable(sqlstr, TableName, True)
			
			sqlstr = dbHelper.GetSelectQuery("brgradeactypecharges") & " where BranchGrade = " & pToBrGrade & " and AcType = " & pToAcType & " and UPPER(CurrencyCode)='" & pToCurrency.ToUpper.Replace("'", "''") & "'"
			rsNew = OpenDataTable(sqlstr, TableName, True)
			' Delete already existential rows
			For Each r2 In rsNew.Rows
				r2.Delete()
			Next r2
			UpdateDataTable(rsNew)
			
			' Add new from rsOld to rsNew
			For Each r3 In rsOld.Rows
				rw = rsNew.NewRow
				rw("PatternNo") = r3.Item("PatternNo")
				rw("PLAcNo") = r3.Item("PLAcNo")
				rw("Frequency") = r3.Item("Frequency")
				rw("ChargesNo") = r3.Item("ChargesNo")
				rw("BranchGrade") = pToBrGrade
				rw("AcType") = pToAcType
				rw("CurrencyCode") = pToCurrency
				rsNew.Rows.Add(rw)
				rw = Nothing
			Next r3
			
			InsertUpdateRecord(rsNew)
			
			CopyEntries = True
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "CopyEntries", gModuleName, True)
			
		Finally
			rsNew = Nothing
			rsOld = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Deletes every row for the grade and account type, in all currencies, with one statement;
	''' returns True unless ExecuteQuery throws.
	''' </summary>
	Public Function CancelCopyEntries(ByVal pToBrGrade As Short, ByVal pToAcType As Short) As Boolean
		Try
			Dim sqlstr As String
			
			sqlstr = " Delete from brgradeactypecharges where BranchGrade = " & pToBrGrade & " and AcType = " & pToAcType
			ExecuteQuery(sqlstr, True, 180)
			CancelCopyEntries = True
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "CancelCopyEntries", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Finds charges with this number that have a frequency above 1 in the grade of the branch
	''' whose code is pBrId.
	''' </summary>
	Public Function IsPeriodical(ByVal pChargesNo As Integer, ByVal pBrId As Integer) As Boolean
		Dim rsTemp As New DataTable
		Dim SqlStr As String
		
		Try
			
			SqlStr = " select a.frequency from brgradeactypecharges a, chargesmaster b, branchmaster c Where a.frequency > 1 And a.chargesno = b.chargesno and a.branchgrade = c.branchgrade and c.code = " & pBrId
			SqlStr = SqlStr & " and a.chargesno = " & pChargesNo
			
			rsTemp = OpenDataTable(SqlStr, TableName, True)
			
			' Only the first returned row is inspected; no row, a null frequency or a value of 1
			' or less gives False.
			If rsTemp.Rows.Count = 0 Then
				IsPeriodical = False
			Else
				If Not rsTemp.Rows(0).IsNull(0) Then
					If Val(rsTemp.Rows(0)(0) & "") > 1 Then
						IsPeriodical = True
					Else
						IsPeriodical = False
					End If
				Else
					IsPeriodical = False
				End If
			End If
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "IsPeriodical", gModuleName, True)
		Finally
			rsTemp = Nothing
		End Try
	End Function
	
	''' <summary>
	''' All charges for one grade, account type and currency.
	''' </summary>
	Public Function GetRecordByGradeAcTypeCurrency(ByVal pBrGradeId As Integer, ByVal pAcType As Integer, ByVal CurrenctCode As String) As DataTable
		Try
			Dim TempSqlQuery As String
			TempSqlQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchGrade = " & pBrGradeId & " AND AcType = " & pAcType & " AND UPPER(CurrencyCode)='" & CurrenctCode.ToUpper.Replace("'", "''") & "'"
			GetRecordByGradeAcTypeCurrency = OpenDataTable(TempSqlQuery, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecordForBrGradeAcType", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Overload of GetRecord keyed by grade, type, currency and charge number; it takes no query
	''' override.
	''' </summary>
	Public Function GetRecord(ByVal pBrGradeId As Integer, ByVal pAcType As Integer, ByVal CurrenctCode As String, ByVal ChargesNo As Integer) As DataTable
		Try
			Dim TempSqlQuery As String
			TempSqlQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchGrade = " & pBrGradeId & " AND AcType = " & pAcType & " AND UPPER(CurrencyCode)='" & CurrenctCode.ToUpper.Replace("'", "''") & "' AND ChargesNo=" & ChargesNo
			GetRecord = OpenDataTable(TempSqlQuery, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecord", gModuleName, True)
		End Try
	End Function
	''' <summary>
	''' All charges for one grade and currency, across every account type.
	''' </summary>
	Public Function GetRecordByGradeCurrency(ByVal pBrGradeId As Integer, ByVal CurrenctCode As String) As DataTable
		Try
			Dim TempSqlQuery As String
			TempSqlQuery = dbHelper.GetSelectQuery(TableName) & " WHERE BranchGrade = " & pBrGradeId & " AND UPPER(CurrencyCode)='" & CurrenctCode.ToUpper.Replace("'", "''") & "'"
			GetRecordByGradeCurrency = OpenDataTable(TempSqlQuery, TableName, True)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecordByGradeCurrency", gModuleName, True)
		End Try
	End Function
	
	''' <summary>
	''' Runs whatever SQL statement is passed in through ExecuteQuery; the affected row count is
	''' discarded, and the result is True unless an error is thrown.
	''' </summary>
	Public Function ExecCmd(ByVal SqlQuery As String) As Boolean
		Try
			Dim pRowsAffected As Integer
			pRowsAffected = ExecuteQuery(SqlQuery, True, 180)
			ExecCmd = True
		Catch exc As Exception
			Throw LANVOVEXError(exc, "ExecCmd", gModuleName, True)
		End Try
		
	End Function
	
End Class
