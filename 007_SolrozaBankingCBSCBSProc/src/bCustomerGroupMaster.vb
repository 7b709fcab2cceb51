' Manages customer group master records (code, description, e-mail and group limit) and forwards
' group-level customer, report and statement queries to dCustomerGroupMaster. GetRecord loads a
' table into rsMain, and FillProperties copies only Code from it. InsertUpdateRecord appends a row
' for an insert. For an update it first runs RecordChanges, which compares the stored row with the
' properties and logs each difference to bChangeHistory under one batch number. It then writes the
' properties into row 0 with FillRs and saves the table. A new insert is logged afterwards through
' ADDChangeHistory. GetStatementListForMultipleAc also works out running balances per account over
' the rows it returns.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.data
Public Class bCustomerGroupMaster
   Inherits BusinessCommon

   Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerGroupMaster"

   Private mvarCode As Integer
   Private mvarDescription As String
   Private mvarEmailID As String
   Private mvarGroupLimit As Decimal

   ''' <summary>
   ''' The caller sets these public fields before saving. They are passed unchanged into every
   ''' ADDChangeHistory and AddChanges call, with CorrectedOpr given twice each time.
   ''' </summary>
   Public CorrectedOpr As Integer
   Public CorrectedNode As Integer

   '-------------------------------------------
   ' For recording changes
   '-------------------------------------------
   Private iBatchID As Integer
   ''' <summary>
   ''' RecordChanges sets this to True when any field differs. This class never resets it, so after
   ''' one detected change it stays True for the life of the object.
   ''' </summary>
   Private bDataChanged As Boolean

   ''' <summary>
   ''' This is the table from dCustomerGroupMaster.GetRecord. Only Rows(0) is read or written.
   ''' </summary>
   Private rsMain As System.Data.DataTable

   Public Property code() As Integer
      Get
         code = mvarCode
      End Get
      Set(ByVal Value As Integer)
         mvarCode = Value
      End Set
   End Property


   Public Property Description() As String
      Get
         Description = mvarDescription
      End Get
      Set(ByVal Value As String)
         mvarDescription = Value
      End Set
   End Property


   Public Property EmailID() As String
      Get
         EmailID = mvarEmailID
      End Get
      Set(ByVal Value As String)
         mvarEmailID = Value
      End Set
   End Property

   Public Property GroupLimit() As Decimal
      Get
         GroupLimit = mvarGroupLimit
      End Get
      Set(ByVal Value As Decimal)
         mvarGroupLimit = Value
      End Set
   End Property

   ''' <summary>
   ''' Only Code is copied back. Description, EmailID and GroupLimit keep their property values, so
   ''' after GetRecord they still hold whatever the caller last set, not the stored row. A null Code
   ''' column raises an exception here, which is rethrown through LANVOVEXError.
   ''' </summary>
   Private Sub FillProperties()

      Try
         With rsMain
            code = .Rows(0)("Code")
         End With
      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillProperties", gModuleName)
      End Try

   End Sub

   Private Sub FillRs()

      Try
         With rsMain
            ' Code is written on every save, even when it is 0. The other three columns turn an
            ' empty string or a zero value into DBNull.
            .Rows(0)("Code") = code
            .Rows(0)("Description") = IIf(Description = "", DBNull.Value, Description)
            .Rows(0)("EmailId") = IIf(EmailID = "", DBNull.Value, EmailID)
            .Rows(0)("GroupLimit") = IIf(GroupLimit = 0, DBNull.Value, GroupLimit)


         End With
      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillRs", gModuleName)
      End Try

   End Sub

   ''' <summary>
   ''' Returns False when the table has no rows. A table of Nothing from the data class causes an
   ''' exception on Rows.Count, which is rethrown, instead of a False result.
   ''' </summary>
   Public Function GetRecord(ByRef pCode As Short) As Boolean
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster

         rsMain = clsCustomerGroupMaster.GetRecord(pCode)

         GetRecord = False
         If rsMain.Rows.Count <> 0 Then
            FillProperties()
            GetRecord = True
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetRecord", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
      '------------------------------------------------------------------
      ' Purpose:         To Insert new Record
      '------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster
      Dim rsTmp As DataRow

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster

         ' When nothing has been loaded yet, the record for the current code is fetched. An update
         ' then has a stored row to compare and overwrite, and an insert gets the table's columns.
         ' Example: with code 12 and no group 12 stored, GetRecord returns an empty table, and the
         ' row appended below becomes Rows(0), which FillRs fills.
         If rsMain Is Nothing Then
            rsMain = New DataTable
            Call GetRecord(code)
         End If

         If UpdateMode = DataUpdateEnum.Insert Then

            rsTmp = rsMain.NewRow
            rsMain.Rows.Add(rsTmp)
         End If
         ' RecordChanges must run before FillRs. It compares the values still stored in row 0 with
         ' the properties, and once FillRs has copied the properties in, nothing would differ and
         ' nothing would be logged.
         If UpdateMode = DataUpdateEnum.Update Then
            RecordChanges()
         End If

         ' To Fill Recordset
         FillRs()

         ' To Update Record
         InsertUpdateRecord = clsCustomerGroupMaster.InsertUpdateRecord(rsMain)


         clsCustomerGroupMaster = Nothing

         ' To Fill Properties
         FillProperties()
         ' The insert history entry is written after the save and after FillProperties, so it uses
         ' Code as read back from the saved row.
         If UpdateMode = DataUpdateEnum.Insert Then
            ADDChangeHistory(9999, "CustomerGroupMaster", "Code", code, "New Code " & code, code, 0, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, code, 0, Nothing, Nothing, 0)
         End If
      Catch ex As Exception
         Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
      End Try

   End Function

   ''' <summary>
   ''' The comma-separated customer id string and the group number go straight to the data class.
   ''' Its Boolean result is returned unchanged.
   ''' </summary>
   Public Function UpdateCmdByExc(ByVal pCustIds As String, ByVal pGroupNo As Short) As Boolean
      Dim clsCustomerGroupMaster As dCustomerGroupMaster


      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster

         UpdateCmdByExc = clsCustomerGroupMaster.UpdateCmdByExc(pCustIds, pGroupNo)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "UpdateCmdByExc", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   Public Function GetList() As System.Data.DataTable
      '----------------------------------------------------------------
      ' Purpose:         To Get list 
      '----------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetList = clsCustomerGroupMaster.GetList
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetList", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   ''' <summary>
   ''' pFromCustId and pToCustId give the customer range. A pGroupId of 0 is the default when no
   ''' group is passed. All four arguments go straight to the data class, with pInner passed ByRef.
   ''' </summary>
   Public Function GetCustListByGroupID(ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pGroupId As Short = 0, Optional ByRef pInner As Boolean = False) As System.Data.DataTable
      '----------------------------------------------------------------------
      ' Purpose:         To Get customer details by group id
      '----------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetCustListByGroupID = clsCustomerGroupMaster.GetCustListByGroupID(pFromCustId, pToCustId, pGroupId, pInner)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetCustListByGroupID", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

    Public Function GetCustListByGroupIDForView(ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pGroupId As Short = 0, Optional ByRef pInner As Boolean = False) As System.Data.DataTable


      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetCustListByGroupIDForView = clsCustomerGroupMaster.GetCustListByGroupIDForView(pFromCustId, pToCustId, pGroupId, pInner)
      Catch ex As Exception
         ' Errors here are tagged with the name "GetCustListByGroupID", the same as the non-view
         ' method, so their log entries cannot be told apart by method name.
         Throw LANVOVEXError(ex, "GetCustListByGroupID", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function


   Public Function GetCustDetailsByGroupID(Optional ByVal pGroupId As Short = 0) As System.Data.DataTable
      '----------------------------------------------------------------------
      ' Purpose:         To Get Detail Report details by group ID
      '----------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetCustDetailsByGroupID = clsCustomerGroupMaster.GetCustDetailsByGroupID(pGroupId)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetCustDetailsByGroupID", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   Public Function GetCustReportByGroupID(Optional ByVal pGroupId As Short = 0) As System.Data.DataTable
      '----------------------------------------------------------------------
      ' Purpose:         To Get Detail Report details by group ID & Cust ID
      '----------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetCustReportByGroupID = clsCustomerGroupMaster.GetCustReportByGroupID(pGroupId)
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetCustReportByGroupID", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Returns Nothing, not an empty table, when no rows come back. Unless pOnlyNillTrnAc is True,
   ''' each row gets a running Balance and a prefixed Particulars. These are computed in the order
   ''' the rows arrive, so rows must be grouped by AcNo and in posting order, or the balance
   ''' restarts partway through an account.
   ''' </summary>
   Public Function GetStatementListForMultipleAc(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pCustIds As String, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pCloseInd As Short, ByVal pOnlyNillTrnAc As Boolean, ByVal pTerminalId As Integer, ByVal pUserID As String) As System.Data.DataTable
		Dim clsCustomerGroupMaster As dCustomerGroupMaster

		Try
			clsCustomerGroupMaster = New dCustomerGroupMaster
			Dim rsTmp As DataTable = clsCustomerGroupMaster.GetStatementListForMultipleAc _
			 (pBranchCode, pWorkingDate, pCustIds, pFromDate, pToDate, pCloseInd, pOnlyNillTrnAc, pTerminalId, pUserID)
			If rsTmp.Rows.Count = 0 Then
				Return Nothing
			End If

			' When only nil-transaction accounts are requested, the table is returned exactly as
			' the data class produced it, with no balance or Particulars processing.
			If pOnlyNillTrnAc = True Then
			Else
				Dim pAcBal As Decimal
				Dim pAcNo As Double
				For Each dRow As DataRow In rsTmp.Rows
					' The balance restarts at the account's opbal (a null opbal counts as 0) on
					' the first row and whenever AcNo changes. Because pAcNo = 0 is also a reset
					' condition, an account numbered 0 restarts on every row. Example: opbal 1000,
					' then CrDr 1 with Amount 200 gives 1200, then CrDr 5 with Amount 50 gives
					' 1150.
					If pAcNo = 0 Or pAcNo <> dRow("AcNo") Then
						pAcBal = 0
						pAcBal = IIf(IsDBNull(dRow("opbal")), 0, dRow("opbal"))
					End If
					pAcBal = pAcBal + IIf(dRow("CrDr") < 4, dRow("Amount"), -dRow("Amount"))

					dRow("Balance") = pAcBal
					' CrDr below 4 adds to the balance and is prefixed "By - ", while above 3
					' subtracts and is prefixed "To - ". The TrnType (empty when null) comes next,
					' then the old text, and the whole result is cut to 100 characters.
					If dRow("crdr") < 4 Then
						dRow("Particulars") = Left("By - " & IIf(IsDBNull(dRow("TrnType")), "", dRow("TrnType")) & " " & dRow("Particulars"), 100)
					ElseIf dRow("crdr") > 3 Then
						dRow("Particulars") = Left("To - " & IIf(IsDBNull(dRow("TrnType")), "", dRow("TrnType")) & " " & dRow("Particulars"), 100)
					End If
					pAcNo = dRow("AcNo")
				Next
			End If
			Return rsTmp
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetStatementListForMultipleAc", gModuleName)
		Finally
			clsCustomerGroupMaster = Nothing
		End Try

	End Function

   ''' <summary>
   ''' Returns the data class's next code unchanged, as a Long, while the code property is an
   ''' Integer.
   ''' </summary>
   Public Function GetNextCode() As Long
      '----------------------------------------------------------------------
      ' Purpose:         To Get Next Code
      '----------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetNextCode = clsCustomerGroupMaster.GetNextCode()
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Only the data class's delete runs here. No change-history entry is written for a deletion.
   ''' </summary>
   Public Function DeleteGroup(ByVal GroupCode As Long) As Boolean
      '----------------------------------------------------------------------
      ' Purpose:         To Delete Group by Group id
      '----------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster

      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         DeleteGroup = clsCustomerGroupMaster.DeleteGroup(GroupCode)
         clsCustomerGroupMaster = Nothing
      Catch ex As Exception
         Throw LANVOVEXError(ex, "DeleteGroup", gModuleName)
      Finally
         clsCustomerGroupMaster = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Returns 0 when the call fails before assignment, but any exception is still rethrown.
   ''' lPBalOpMismatchInd is a local value handed to the data call, and it is not passed back to the
   ''' caller.
   ''' </summary>
   Public Function GetCustGroupIDByAcNo(ByVal AcNo As Long) As Integer
      '----------------------------------------------------------------------
      ' Purpose:         To Get CustomerGroupId By Ac No
      '----------------------------------------------------------------------
      Dim clsCustomerGroupMaster As dCustomerGroupMaster
      Dim lPBalOpMismatchInd As Decimal
      GetCustGroupIDByAcNo = 0
      Try
         clsCustomerGroupMaster = New dCustomerGroupMaster
         GetCustGroupIDByAcNo = clsCustomerGroupMaster.GetCustGroupIDByAcNo(AcNo, lPBalOpMismatchInd)

         clsCustomerGroupMaster = Nothing
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetCustGroupIDByAcNo", gModuleName)
      End Try

   End Function

   ''' <summary>
   ''' Fetches the working date for 9999 and takes a new batch number even when nothing has changed.
   ''' Each of the three columns is compared separately, and one AddChanges entry is written per
   ''' difference. Strings are trimmed on both sides, a null column reads as "" through ToString,
   ''' and appending "" turns a Nothing property into "". So a stored " Gold " against a property
   ''' "Gold", or a null against "", logs nothing.
   ''' </summary>
   Private Sub RecordChanges()
      '-------------------------------------------------------------------
      ' Purpose:         Enter the changes into Audittrail
      '-------------------------------------------------------------------
      Dim mworkingDate As Object
      Dim rsTmp As System.Data.DataTable
      Dim clsChangeHistory As bChangeHistory

      Try
         mworkingDate = FetchWorkingDate(9999)
         iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
         '-------------------------------------------------------------
         ' Convert recordset into Data table
         '-------------------------------------------------------------
         rsTmp = rsMain
         '------------------------------------------
         ' Add changes into table
         '------------------------------------------
         clsChangeHistory = New bChangeHistory
         '-------------------------------------------------------------
         ' Check Changes between Description
         '-------------------------------------------------------------
         If rsMain.Rows(0)("Description").ToString.Trim <> (Description & "").Trim Then
            bDataChanged = True
            clsChangeHistory.AddChanges(9999, iBatchID, "CustomerGroupMaster", _
                                          "Description", rsMain.Rows(0)("Description").ToString.Trim, "Old Description : " & rsMain.Rows(0)("Description").ToString.Trim, (Description & "").Trim, "New Description: " & (Description & "").Trim, code, 0, mworkingDate, CorrectedOpr, CorrectedOpr, 1, _
                                          CorrectedNode, System.DBNull.Value, code, 0, Nothing, Nothing)
         End If
         '---------------------------------------------------------------
         ' Check Changes between EmailId
         '---------------------------------------------------------------
         If rsMain.Rows(0)("EmailId").ToString.Trim <> (EmailID & "").Trim Then
            bDataChanged = True
            clsChangeHistory.AddChanges(9999, iBatchID, "CustomerGroupMaster", _
                                          "EmailId", rsMain.Rows(0)("EmailId").ToString.Trim, "Old EmailId : " & rsMain.Rows(0)("EmailId").ToString.Trim, (EmailID & "").Trim, "New EmailId: " & (EmailID & "").Trim, code, 0, mworkingDate, CorrectedOpr, CorrectedOpr, 1, _
                                          CorrectedNode, System.DBNull.Value, code, 0, Nothing, Nothing)
         End If
         '--------------------------------------------------------------
         ' Check Changes between GroupLimit
         '--------------------------------------------------------------
         If CType(GetDecimalValue(rsMain.Rows(0)("GroupLimit")), Decimal) <> GroupLimit Then
            ' The stored limit goes through GetDecimalValue before it is compared and converted to
            ' text for the old-value fields. The property limit is logged as is.
            bDataChanged = True
            ' The stored limit passes through GetDecimalValue before it is compared and logged.
            clsChangeHistory.AddChanges(9999, iBatchID, "CustomerGroupMaster", _
                                          "GroupLimit", CType(GetDecimalValue(rsMain.Rows(0)("GroupLimit")), String), "Old GroupLimit : " & CType(GetDecimalValue(rsMain.Rows(0)("GroupLimit")), String), CType(GroupLimit, String), "New GroupLimit: " & CType(GroupLimit, String), code, 0, mworkingDate, CorrectedOpr, CorrectedOpr, 1, _
                                         CorrectedNode, System.DBNull.Value, code, 0, Nothing, Nothing)
         End If

         rsTmp = Nothing
      Catch ex As Exception
         Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
      End Try

   End Sub
End Class
