' Holds one TrnFinInc row in public fields and moves it to and from the database. InsertUpdate
' writes the fields as an insert on the caller's connection and transaction. GetRecord loads the
' row matching a UTN and agent code into the same fields. IsUTNDuplicate counts rows matching the
' UTN and AgentCode fields currently set, so those two fields must be filled before it is called.
Imports System.Text
Imports System.Data.Common

Public Class dTrnFinInc
	Inherits DataCommon

#Region "Variables"
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnFinInc"
	Protected Const TableName As String = "TrnFinInc"
#End Region

#Region "Data Variables"
	Public Auto As Int32
	Public TrnDate As Date
	Public UTN As Int64
	Public AgentCode As Int32
	Public DeviceId As String
	Public TDBatchNumber As Int32
	Public ScrollId As Int32
	Public Amount As Decimal
	Public Particulars As String
	Public OrgCRDR As Byte
	Public OrgUser As Int32
	Public Status As Byte
	Public EntryTime As Date

#End Region

#Region "Constructor"
	Sub New()
	End Sub
#End Region

#Region "Insert/Update "

	Public Function InsertUpdate(ByVal pConnObj As DbConnection, ByVal pTransObj As DbTransaction) As Boolean
		Dim sbQuery As StringBuilder
		Dim sQuery As String
		Try
			sbQuery = New StringBuilder

			' The column list leaves out Auto and Particulars, so the values in those fields are
			' not stored by this insert.
			sbQuery.Append("insert  into TrnFinInc (TrnDate,UTN,AgentCode,DeviceId,TDBatchNumber,ScrollId,Amount,OrgCRDR,OrgUser,EntryTime,Status) ")
			sbQuery.Append("values ('")
			sbQuery.Append(TrnDate.ToString(SQLDATEFORMAT))
			sbQuery.Append("',")
			sbQuery.Append(UTN.ToString)
			sbQuery.Append(",")
			sbQuery.Append(AgentCode.ToString)
			sbQuery.Append(",'")
			sbQuery.Append(DeviceId.ToString.Replace("'", "''"))
			sbQuery.Append("',")
			sbQuery.Append(TDBatchNumber.ToString)
			sbQuery.Append(",")
			sbQuery.Append(ScrollId.ToString)
			sbQuery.Append(",")
			' Invariant culture keeps "." as the decimal separator whatever the thread culture is,
			' so 1234.5 is written as 1234.5 and not as 1234,5.
			sbQuery.Append(Amount.ToString(System.Globalization.CultureInfo.InvariantCulture))
			sbQuery.Append(",")
			sbQuery.Append(OrgCRDR.ToString)
			sbQuery.Append(",")
			sbQuery.Append(OrgUser.ToString)
			sbQuery.Append(",'")
			sbQuery.Append(EntryTime.ToString(SQLDATEFORMAT))
			sbQuery.Append("', ")
			sbQuery.Append(Status.ToString)
			sbQuery.Append(" )")

			sQuery = sbQuery.ToString

			' The statement runs on the caller's connection and transaction, so committing or
			' rolling back is the caller's job.
			ExecuteQuery(sQuery, pConnObj, pTransObj)
			Return True

		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdate", "dtransaction.dTrnFinInc")
		Finally
			sbQuery = Nothing
			sQuery = ""
		End Try

	End Function
#End Region

#Region "Select"

	Public Function GetRecord(ByVal lngUTN As Long, ByVal intAgentcode As Integer) As Boolean

		Dim dt As DataTable
		Dim mRow As DataRow
		Dim bFound As Boolean = False

		Dim strQuery As String

		Try

			dt = New DataTable
			strQuery = "Select " + dbHelper.GetFieldNames(TableName) + " from TrnFinInc where UTN = " & lngUTN & " and Agentcode=" & intAgentcode
			dt = Me.OpenDataTable(strQuery, TableName, True)

			' Fields are reset before the read, so a miss leaves them at the defaults. Auto,
			' AgentCode and EntryTime are not reset there and keep their earlier values.
			Call InitializeValues()

			If Not dt Is Nothing Then
				If dt.Rows.Count > 0 Then
					mRow = dt.Rows(0)
					' Nullable columns map DBNull to 0. trndate, UTN, AgentCode, DeviceID and
					' entrytime are assigned without a DBNull check, so they are expected to be
					' filled.
					Auto = IIf(IsDBNull(mRow.Item("auto")), 0, mRow.Item("auto"))
					TrnDate = mRow.Item("trndate")
					UTN = mRow.Item("UTN")
					AgentCode = mRow.Item("AgentCode")
					DeviceId = mRow.Item("DeviceID")
					TDBatchNumber = IIf(IsDBNull(mRow.Item("tdbatchnumber")), 0, mRow.Item("tdbatchnumber"))
					ScrollId = IIf(IsDBNull(mRow.Item("scrollid")), 0, mRow.Item("scrollid"))
					Amount = IIf(IsDBNull(mRow.Item("amount")), 0, mRow.Item("amount"))
					OrgCRDR = IIf(IsDBNull(mRow.Item("orgcrdr")), 0, mRow.Item("orgcrdr"))
					OrgUser = IIf(IsDBNull(mRow.Item("orguser")), 0, mRow.Item("orguser"))
					EntryTime = mRow.Item("entrytime")
					Status = IIf(IsDBNull(mRow.Item("status")), 0, mRow.Item("status"))
					bFound = True
				End If
			End If
		Catch Excep As Exception
			Throw LANVOVEXError(Excep, "GetRecord", gModuleName)
		Finally
			' The table is cleared and disposed whether or not a row was found, and also when an
			' error is rethrown.
			If Not dt Is Nothing Then
				dt.Rows.Clear()
				dt.Dispose()
			End If
			dt = Nothing
			mRow = Nothing
			strQuery = ""
		End Try
		' True only when a row was copied into the fields.
		Return bFound
	End Function

	Public Function IsUTNDuplicate() As Boolean
		Try
			Dim lngcount As Object
			Dim sQuery As String = "select COUNT(*) from TrnFinInc where UTN=" & Me.UTN & " and Agentcode =" & Me.AgentCode
			lngcount = Me.ExecuteScalar(sQuery)
			' A null or missing scalar is treated as no duplicate.
			If IsDBNull(lngcount) Or IsNothing(lngcount) Then Return False
			' For example, a count of 1 for this UTN and agent returns True.
			If CLng(lngcount) > 0 Then
				Return True
			Else
				Return False
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsUTNDuplicate", gModuleName)
		Finally

		End Try
	End Function

#End Region

#Region "InitializeValues "

	''' <summary>
	''' Sets TrnDate to today and clears the other listed fields to 0 or an empty string.
	''' </summary>
	Private Sub InitializeValues()
		TrnDate = Date.Today
		UTN = 0
		TDBatchNumber = 0
		ScrollId = 0
		Amount = 0
		Particulars = ""
		OrgCRDR = 0
		OrgUser = 0
		Status = 0
		DeviceId = ""

	End Sub

#End Region

End Class
