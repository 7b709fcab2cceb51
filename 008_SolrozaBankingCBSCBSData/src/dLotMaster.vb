' Reads and writes clearing lot records in the LotMaster table, with each lot identified by
' branch, lot date, clearing type and its per-day number in the Auto column. Each query is built
' as SQL text, run through OpenDataTable from the inherited DataCommon helpers, and returned as a
' DataTable. Any failure is rethrown through basGen.LANVOVEXError along with the method name and
' gModuleName. New rows get their Auto number in InsertUpdateRecord from GetNextLotNo before
' UpdateDataTable saves them. The list methods select lots by their Despatch, Received, Merged,
' Reversed and Status flags, and some join BranchMaster to filter by city. MarkLotAsReversedNew
' changes ClearingTransactions instead of LotMaster.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient


Public Class dLotMaster
	Inherits DataCommon

	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLotMaster"
	Protected Const TableName As String = "LotMaster"


	''' <summary>
	''' When sQuery is given, its text is run as it is and the branch, date, clearing type and Auto
	''' arguments are ignored; otherwise exactly one lot is selected by all four keys.
	''' </summary>
	Public Function GetRecord(ByVal pBranchId As Integer, ByVal pLotDate As Object, ByVal pClgType As Short, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
		Dim recSet As DataTable
		Dim sSql As String
		Try

			If IsNothing(sQuery) Then
				sSql = "Select " & dbHelper.GetFieldNames(TableName) & " From LotMaster Where BranchCode=" & pBranchId & " And LotDate='" & GetDateStringForSQL(CDate(pLotDate), False) & "' And ClgType=" & CStr(pClgType) & " And Auto=" & pAuto
			Else
				sSql = sQuery
			End If


			recSet = OpenDataTable(sSql, TableName, True)

			Return (recSet)
		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetRecord", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Gives the next Auto number within one branch, lot date and clearing type. For example, if
	''' lots 1, 2 and 3 exist, MAX(Auto)+1 gives 4. If there are none, MAX is NULL and so is NULL+1,
	''' and the IIf turns that into 1.
	''' </summary>
	Public Function GetNextLotNo(ByVal pBranchId As Integer, ByVal pLotDate As Object, ByVal pClearingType As Short) As Integer
		Try

			Dim sSql As String
			sSql = "Select MAX(Auto)+ 1 As NewValue From LotMaster Where BranchCode=" & pBranchId & " And LotDate='" & GetDateStringForSQL(CDate(pLotDate), False) & "' And ClgType=" & CStr(pClearingType)
			Dim recSet As DataTable = OpenDataTable(sSql, "", True)
			If recSet.Rows.Count > 0 Then
				' IIf evaluates both branches and returns Object; Option Strict Off lets that
				' Object be assigned to the Integer result.
				GetNextLotNo = IIf(IsDBNull(recSet.Rows(0).Item(0)), 1, recSet.Rows(0).Item(0))
			End If
			recSet = Nothing

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetNextLotNo", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Numbers only rows in the Added state, so edited rows keep their Auto values. The dictionary
	''' exists only for this call and is keyed by branch, formatted lot date and clearing type, so
	''' rows for the same lot group share one entry.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
		Try
			Dim lastNo As New System.Collections.Generic.Dictionary(Of String, Integer)
			For Each r As DataRow In rs.Rows
				If r.RowState = DataRowState.Added Then
					Dim k As String = CStr(r("BranchCode")) & "|" & GetDateStringForSQL(CDate(r("LotDate")), False) & "|" & CStr(r("ClgType"))
					' The lambda is passed to NextNumberInSave instead of a value, so the database
					' lookup for this row's key runs only if NextNumberInSave calls it.
					r("auto") = NextNumberInSave(lastNo, k, Function() GetNextLotNo(CInt(r("BranchCode")), r("LotDate"), CShort(r("ClgType"))))
				End If
			Next r

			' Saving happens only after every added row has its Auto set, because Auto is part of
			' each lot's key.
			InsertUpdateRecord = UpdateDataTable(rs, True)
		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "InsertUpdateRecord", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Without vrLotDate this returns every lot of the branch across all dates. Either way the rows
	''' are ordered by Auto.
	''' </summary>
	Public Function GetListByBranchCode(ByVal lgBranchCode As Integer, Optional ByRef vrLotDate As Object = Nothing) As DataTable
		Try
			Dim sSql As String

			sSql = " select " & dbHelper.GetFieldNames(TableName) & " from LotMaster where branchcode=" & lgBranchCode

			If Not IsNothing(vrLotDate) Then
				sSql = sSql & " and lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "'"
			End If

			sSql = sSql & " order by auto"

			GetListByBranchCode = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetListByBranchCode", gModuleName, True)
		End Try

	End Function

	Public Function GetListToMarkReceived(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal vrLotDate As Object) As DataTable
		Try
			Dim sSql As String

			' The GetIsNullForSQL prefix forms an IS-NULL style call, so a NULL Status or Received
			' counts as 0. Only despatched lots that are not yet received and have Status 0 on the
			' given date qualify.
			sSql = " Select Auto,TrnDate,StRecNo,EndRecNo,TotalRcds,Amount,Received,LotDate " & _
			       " From LotMaster Where " & GetIsNullForSQL() & "(Status,0)=0 And " & GetIsNullForSQL() & "(Received,0)=0  And BranchCode=" & _
			       lgBranchId & " And Despatch=1 And Clgtype=" & CStr(intClgTp) & " And LotDate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' Order By LotDate,Auto "


			GetListToMarkReceived = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetListToMarkReceived", gModuleName, True)
		End Try

	End Function

	Public Function GetListToMarkAsMerged(ByVal intClgTp As Short, ByVal intCityCode As Short) As DataTable
		Try
			Dim sSql As String

			' Lists received lots of one clearing type that are not merged or reversed, for every
			' branch in the given city, ordered per branch. Rows with Status 9 are left out.
			sSql = " Select l.Auto,l.BranchCode,b.Name,l.TotalRcds,l.Amount,l.LotDate " & _
			       " From LotMaster l,BranchMaster b Where l.BranchCode = b.Code And l.Received = 1 And l.ClgType=" & CStr(intClgTp) & " And " & _
			       GetIsNullForSQL() & "(l.Merged,0)=0 And (l.Reversed=0 or l.Reversed is Null) And " & GetIsNullForSQL() & "(L.Status,0)<>9  And " & _
			       "b.CityCode=" & CStr(intCityCode) & " Order By l.BranchCode,l.LotDate,l.Auto"
			GetListToMarkAsMerged = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetListToMarkAsMerged", gModuleName, True)
		End Try

	End Function

	Public Function GetListToMarkAsReversed(ByVal intClgTp As Short, ByVal intCityCode As Short) As DataTable
		Try
			Dim sSql As String

			' Uses the same filter as GetListToMarkAsMerged but orders by date across branches
			' instead of grouping by branch.
			sSql = " Select l.Auto,l.Branchcode,b.Name,l.TotalRcds,l.Amount,l.LotDate " & _
			       " From LotMaster l, BranchMaster b Where l.BranchCode = b.Code And l.Received = 1 And l.ClgType=" & CStr(intClgTp) & " And " & _
			       GetIsNullForSQL() & "(l.Merged,0)=0 And (l.Reversed=0 or l.Reversed is Null) And " & GetIsNullForSQL() & "(L.Status,0)<>9 And " & _
			       "b.CityCode=" & CStr(intCityCode) & " Order By L.LotDate,l.Auto"


			GetListToMarkAsReversed = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetListToMarkAsReversed", gModuleName, True)
		End Try

	End Function

	Public Function GetListToMarkAsReversedNew(ByVal intClgTp As Short, ByVal intCityCode As Short, Optional ByVal mBranchCode As Integer = 0) As DataTable
		Dim strCondition As String = "", sSQL As String
		Try

			' An intClgTp of 0 or less drops the clearing-type filter. An mBranchCode of 0 drops
			' the branch filter.
			If intClgTp > 0 Then strCondition = " and c.ClgType = " & CStr(intClgTp)
			If mBranchCode <> 0 Then strCondition = strCondition & " and C.BranchCode = " & CStr(mBranchCode)
			' Groups unprocessed, authorised cheques in ClearingTransactions by lot, summing
			' amounts and counting cheques as PendingChq. The correlated subquery fetches
			' TotalRcds of the matching non-reversed LotMaster row as totChq, so the pending count
			' can be compared with the lot's total. It gives NULL when no such lot exists.
			sSQL = " select Branchcode,lotdate,clgtype,lotno,sum(amount) as amount, count(Chequenumber) as PendingChq, " & _
			       " (select TotalRcds from lotmaster where auto=c.lotno and lotdate = c.lotdate and branchcode=c.branchcode and clgtype=c.clgtype and " & _
			       GetIsNullForSQL() & "(Reversed,0)=0) totChq " & _
			       " from clearingtransactions c,BranchMaster b Where c.BranchCode = b.Code " & strCondition & " And b.CityCode=" & _
			       CStr(intCityCode) & " And " & _
			       GetIsNullForSQL() & "(status, 0) = 0 And lotno > 0 And authorised = 1 group by branchcode,lotdate,clgtype,lotno order by lotdate desc, clgtype "
			GetListToMarkAsReversedNew = OpenDataTable(sSQL, TableName, True)
		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetListToMarkAsReversedNew", gModuleName, True)
		End Try
	End Function

	Public Function getLotListtoMarkReverse(ByVal intClgTp As Short, ByVal intCityCode As Short, Optional ByVal mBranchCode As Integer = 0) As DataTable
		Try
			Dim sSQL As String
			' Reads LotMaster directly and yields the same column names as
			' GetListToMarkAsReversedNew, with totChq and PendingChq both taken from TotalRcds.
			' The branch filter is always applied here, so the default 0 matches only BranchCode
			' 0.
			sSQL = "select branchcode,lotdate,clgtype,auto as lotno,max(amount) as amount,max(TotalRcds) totChq,max(TotalRcds) as PendingChq from LotMaster where " & _
			       " ClgType = " & CStr(intClgTp) & " and BranchCode = " & mBranchCode & "  and " & _
			       GetIsNullForSQL() & "(Reversed,0)=0 group by branchcode,lotdate,clgtype,auto order by lotdate desc, clgtype "
			getLotListtoMarkReverse = OpenDataTable(sSQL, "", True)
		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "getLotListtoMarkReverse", gModuleName, True)
		End Try
	End Function

	Public Function GetListForDespatch(ByVal lgBranchId As Integer) As DataTable
		Try
			Dim sSql As String

			' Lots qualify only while none of Despatch, Received or Merged is set (NULL counting
			' as 0) and Status is not 9.
			sSql = " Select Auto,ClgType,LotDate,StRecno,EndRecno,TotalRcds,Amount From LotMaster Where Branchcode=" & _
			       lgBranchId & " And " & GetIsNullForSQL() & "(Despatch,0)=0  And " & GetIsNullForSQL() & "(Status,0)<>9 And " & _
			       GetIsNullForSQL() & "(Received,0)=0  And " & GetIsNullForSQL() & "(Merged,0)=0 Order By Lotdate,ClgType,Auto"

			GetListForDespatch = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "GetListToMarkAsReversed", gModuleName, True)
		End Try

	End Function

	Public Function BuildRecordSetForLotWiseSummary(ByVal lgBranchId As Integer, ByVal intFromClgTp As Short, ByVal intToCLgTp As Short, ByVal vrFromLotDate As Object, ByVal vrToLotDate As Object) As DataTable
		Try
			Dim sSql As String

			' Both BETWEEN ranges include their end points. The dates are formatted with
			' SQLDATEFORMAT instead of GetDateStringForSQL.
			sSql = "select " & dbHelper.GetFieldNames(TableName) & " from LotMaster where branchcode=" & lgBranchId & " and clgtype between " & CStr(intFromClgTp) & " and " & _
			       CStr(intToCLgTp) & " and lotdate between '" & CDate(vrFromLotDate).ToString(SQLDATEFORMAT(False)) & "' and '" & _
			       CDate(vrToLotDate).ToString(SQLDATEFORMAT(False)) & _
			       "' and " & GetIsNullForSQL() & "(status,0)<>9 order by auto"

			BuildRecordSetForLotWiseSummary = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "BuildRecordSetForLotWiseSummary", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' The city comes from the service branch's BranchMaster row. If no row is found, cityCode
	''' keeps its default of 0, and only branches with CityCode 0 are summed.
	''' </summary>
	Public Function BuildRcdSetForBranchSummForServBr(ByVal vrLotDate As Object, ByVal lgLoginServiceBr As Integer) As DataTable
		Dim sSql As String
		Dim cityCode As Short
		Dim BranchM As dBranchMaster = New dBranchMaster
		Dim recset As DataTable

		Try

			recset = BranchM.GetRecord(lgLoginServiceBr, Nothing)
			If recset.Rows.Count > 0 Then
				' This assignment from an Object cell into a Short relies on Option Strict Off.
				cityCode = recset.Rows(0)("CityCode")
			End If
			' Totals are per branch and clearing type, counting only lots that are merged,
			' received and despatched on the given date.
			sSql = " Select l.Branchcode,B.Name,l.ClgType,Sum(totalrcds) as totchqs, Sum(l.Amount) As totamt " & _
			       " From LotMaster l,Branchmaster b  Where " & GetIsNullForSQL() & "(l.Status,0)<>9 And b.Code=l.Branchcode And l.Merged=1 And L.Received=1 And L.Despatch=1 And b.CityCode=" & _
			       CStr(cityCode) & " And l.LotDate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' Group By Branchcode,Clgtype,b.Name"
			BuildRcdSetForBranchSummForServBr = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "BuildRcdSetForBranchSummForServBr", gModuleName, True)
		End Try

	End Function

	Public Function BuildRcdSetForLotsStripsForServBr(ByVal vrLotDate As Object, ByVal intClgTp As Short, ByVal lgLoginServiceBr As Integer, Optional ByVal FLotNo As Integer = 0, Optional ByVal TLotNo As Integer = 0) As DataTable
		Dim sSql As String
		Dim cityCode As Short
		Dim BranchM As dBranchMaster = New dBranchMaster
		Dim recset As DataTable

		Try

			recset = BranchM.GetRecord(lgLoginServiceBr, Nothing)
			If recset.Rows.Count > 0 Then
				cityCode = recset.Rows(0)("CityCode")
			End If
			' A nonzero FLotNo limits the list to Auto values from FLotNo to TLotNo inclusive. If
			' TLotNo keeps its default of 0 while FLotNo is positive, the range is empty.
			If FLotNo <> 0 Then
				sSql = " select l.branchcode,b.name,l.auto as lotno,totalrcds as totchqs, l.amount as totamt " & _
				       " from LotMaster l,branchmaster b  where " & GetIsNullForSQL() & "(l.status,0)<>9 and b.code=l.branchcode and b.citycode=" & _
				       CStr(cityCode) & " and l.lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' and l.clgtype=" & CStr(intClgTp) & _
				       " and l.auto between " & FLotNo & " and " & TLotNo & " order by l.auto"
			Else
				sSql = " select l.branchcode,b.name,l.auto as lotno,totalrcds as totchqs,l.amount as totamt " & _
				       " from LotMaster l,branchmaster b  where " & GetIsNullForSQL() & "(l.status,0)<>9 and b.code=l.branchcode and b.citycode=" & _
				       CStr(cityCode) & " and l.lotdate='" & GetDateStringForSQL(CDate(vrLotDate), False) & "' and l.clgtype=" & CStr(intClgTp) & _
				       " order by l.auto"
			End If


			BuildRcdSetForLotsStripsForServBr = OpenDataTable(sSql, TableName, True)

		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "BuildRcdSetForLotsStripsForServBr", gModuleName, True)
		End Try

	End Function

	''' <summary>
	''' Releases cheques from a lot by setting their lotno to 0 and lotdate to NULL. This applies
	''' only to authorised cheques with Status 0 or NULL. The LotMaster row itself is not changed
	''' here.
	''' </summary>
	Public Function MarkLotAsReversedNew(ByVal lgBranchId As Integer, ByVal vrLotDate As Date, ByVal lgLotNo As Integer, ByVal intClgType As Short) As Boolean
		Dim sSql As String


		Try

			sSql = " update clearingtransactions set lotno=0,lotdate=null where " & GetIsNullForSQL() & "(status,0)=0 " & _
			       "and Authorised=1 and lotno=" & lgLotNo & " and branchcode=" & lgBranchId & _
			       " and clgtype=" & CStr(intClgType) & " and LotDate='" & _
			       GetDateStringForSQL(vrLotDate, False) & "'"
			' For every clearing type except 6, cheques carrying a return indicator stay attached
			' to the lot.
			If intClgType <> 6 Then
				sSql = sSql & " and (returnindicator=0 or returnindicator is null)"
			End If
			ExecuteQuery(sSql, True, 180)

			' Returns True whenever the update runs without an exception, whatever the number of
			' rows affected.
			MarkLotAsReversedNew = True
		Catch vbErr As Exception
			Throw basGen.LANVOVEXError(vbErr, "MarkLotReverse", gModuleName, True)
		End Try

	End Function


End Class
