Option Strict Off
Option Explicit On
Imports Solroza.Banking
Public Class bDisbursementColl
	Inherits BusinessCommon
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDisbursementColl"
	
	Private mcolDisbColl As Collection
	
	Private Sub Class_Initialize_Renamed()
		mcolDisbColl = New Collection
	End Sub
	
	Public ReadOnly Property Count() As Short
		Get
			Count = mcolDisbColl.Count
		End Get
	End Property
	
	Public Function Item(ByRef Index As Object) As bDisbursementSchedule
		'UPGRADE_WARNING: Couldn't resolve default property of object mcolDisbColl(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		If Index > mcolDisbColl.Count Then
			' An index past the end returns a new blank schedule instead of raising an error. An
			' index of zero or below still goes to the collection lookup, which is 1-based.
			Item = New bDisbursementSchedule
		Else
			'UPGRADE_WARNING: Couldn't resolve default property of object mcolDisbColl(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			Item = mcolDisbColl.Item(Index)
		End If
	End Function
	
	
	Public Function Delete(ByVal Index As Short) As Boolean
		mcolDisbColl.Remove(Index)
		Delete = True
	End Function
	
	Public Function Add(ByVal pAcNo As Long, ByVal pDisbNo As Short, ByVal pDisbDate As Date, ByVal pDisbAmt As Decimal, ByVal pActualDate As Date, ByVal pActualAmt As Decimal, ByVal pOperator As Short, ByVal pSupervisor As Short, ByVal pAuthorised As Short, ByVal pStatus As Short, Optional ByRef pBranchCode As Object = Nothing) As Boolean
		'**********************************************************************
		'   Descrption:     The method adds a bDisbursementSchedule object to the
		'                   mcolDisbColl collection object
		'
		'   Parameters:     pAcNo - Account number
		'                   pDisbNo - Disbursement number
		'                   pDisbDate - Scheduled disbursement date
		'                   pDisbAmt - Scheduled disbursement amount
		'                   pActualDate - Actual disbursement date
		'                   pActualAmt - Actual disbursement amount
		'                   pOperator - Operator
		'                   pSupervisor - Supervisor
		'                   pAuthorised - Authorisation flag
		'                   pStatus - Status
		'                   pBranchCode - Branch code
		'**********************************************************************
		Dim lCount As Short
		Dim objNewMember As bDisbursementSchedule
		
		Try
			
			lCount = NextFreeKey(mcolDisbColl)
			objNewMember = New bDisbursementSchedule
			With objNewMember
				.Acno = pAcNo
				.DisbNo = pDisbNo
				.DisbDate = pDisbDate
				.DisbAmount = pDisbAmt
				.ActualAmount = pActualAmt
				.ActualDate = pActualDate
				.Operator_Renamed = pOperator
				.Supervisor = pSupervisor
				.Authorised = pAuthorised
				.Status = pStatus
				' Branch code is set only when the caller supplies it; otherwise the member keeps
				' its default value.
				If Not IsNothing(pBranchCode) Then .BranchCode = Val(pBranchCode)
			End With
			' The key is the member's 1-based position at the time it is added, or the next unused number.
			mcolDisbColl.Add(objNewMember, CStr(lCount))
			Add = True
			objNewMember = Nothing
			Exit Function
		Catch exc As Exception
			Throw LANVOVEXError(exc, "Add", g_modName)
		End Try
	End Function
	
	
	Private Sub Class_Terminate_Renamed()
		RemoveContents()
	End Sub
	
	Public Sub GetRecords(ByRef pAcNo As Double)
		'**********************************************************************
		'   Descrption:     The method creates records in the collection
		'                   object from the database
		'
		'   Parameters:     pAcNo - Account number
		'**********************************************************************
		Dim objGeneral As New bDisbursementSchedule
		Dim rsGeneral As New DataTable
		
		Try
			objGeneral = New bDisbursementSchedule
			rsGeneral = objGeneral.GetList(pAcNo)
			FillCollection(GetStrings(rsGeneral, "^", "|"))
			objGeneral = Nothing
			Exit Sub
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecords", g_modName)
		End Try
	End Sub
	
	
	Private Sub FillCollection(ByRef strList As String)
		'**********************************************************************
		'    Descrption:     The method creates a member for internal collection
		'                    object from the delimited record list
		'
		'    Parameters:     strList - Delimited record list
		'**********************************************************************
		Dim i As Short
		Dim arrRows As Object
		Dim arrCols As Object
		Dim ret As Boolean
		
		Try
			' Any existing entries are cleared first, so the collection holds only the newly
			' loaded records.
			RemoveContents()
			If strList = "" Then Exit Sub
			'UPGRADE_WARNING: Couldn't resolve default property of object arrRows. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			arrRows = Split(strList, "|")
			' GetStrings leaves no "|" after the last record, so every element is a record.
			For i = 0 To UBound(arrRows)
				'UPGRADE_WARNING: Couldn't resolve default property of object arrRows(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				arrCols = Split(arrRows(i), "^")
				'UPGRADE_WARNING: Couldn't resolve default property of object arrCols(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
				' A disbursement not yet paid has no actual date: it is passed as no date (saved as null).
				ret = Add(Val(arrCols(0)), Val(arrCols(1)), arrCols(2), Val(arrCols(3)), IIf(arrCols(4) = "", Nothing, arrCols(4)), Val(arrCols(5)), Val(arrCols(6)), Val(arrCols(7)), Val(arrCols(8)), Val(arrCols(9)), Val(arrCols(10)))
			Next 
		Catch exc As Exception
			Throw LANVOVEXError(exc, "FillCollection", g_modName)
		End Try
	End Sub
	
	Public Sub RemoveContents()
		'**********************************************************************
		'   Descrption:     The method removes all the members of the mcolDisbColl
		'                   object
		'
		'   Parameters:     none
		'**********************************************************************
		Dim i As Object
		
		Try
			If mcolDisbColl.Count > 0 Then
				' Members are removed from the last position down to 1 so that each remaining
				' index stays valid while earlier members are still present.
				For i = mcolDisbColl.Count To 1 Step -1
					Delete(i)
				Next 
			End If
			Exit Sub
		Catch exc As Exception
			Throw LANVOVEXError(exc, "RemoveContents", g_modName)
		End Try
	End Sub
	
	
	
	Public Sub New()
		MyBase.New()
		' The inner collection must exist before Count, Add or Item is used.
		Class_Initialize_Renamed()
	End Sub
End Class
