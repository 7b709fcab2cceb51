' Holds one charges sub-pattern record (an id and a description) in properties and moves it to and
' from a DataTable that dChargesSubPatternMaster reads and saves. GetRecord loads the table into
' rsMain and copies row 0 into the properties. InsertUpdateRecord copies the properties back into
' row 0 and passes the whole table to the data layer. rsMain is the state these calls share, so an
' update normally follows a load. IsValid and IsExisting check input without touching rsMain.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums


Public Class bChargesSubPatternMaster : Inherits BusinessCommon
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChargesSubPatternMaster"
	
	Private mvarchgSubPatId As String 'local copy
	Private mvarchgSubPatDesc As String 'local copy
	Public ErrorStr As String
	''' <summary>
	''' Table last loaded by GetRecord; only its row 0 is read or written.
	''' </summary>
	Private rsMain As DataTable
	
	Public Property chgSubPatId() As String
		Get
			chgSubPatId = mvarchgSubPatId
		End Get
		Set(ByVal value As String)
			mvarchgSubPatId = value
		End Set
	End Property
	
	Public Property chgSubPatDesc() As String
		Get
			chgSubPatDesc = mvarchgSubPatDesc
		End Get
		Set(ByVal value As String)
			mvarchgSubPatDesc = value
		End Set
	End Property
	
	Private Sub FillProperties()
		
		Try
			
			With rsMain
				' DBNull columns become empty strings, the reverse of FillRs, so empty text
				' round-trips as a database null.
				chgSubPatId = IIf(IsDBNull(.Rows(0).Item("chgSubPatId")), "", .Rows(0).Item("chgSubPatId"))
				chgSubPatDesc = IIf(IsDBNull(.Rows(0).Item("chgSubPatDesc")), "", .Rows(0).Item("chgSubPatDesc"))
			End With
			
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "FillProperties", gModuleName)
		Finally
		End Try
	End Sub
	
	Private Sub FillRs()
		Try
			With rsMain
				
				' Writes into row 0, so update mode needs a row there already; empty values are
				' stored as DBNull.
				.Rows(0).Item("chgSubPatId") = IIf(chgSubPatId = "", DBNull.Value, chgSubPatId)
				.Rows(0).Item("chgSubPatDesc") = IIf(chgSubPatDesc = "", DBNull.Value, chgSubPatDesc)
				
			End With
		Catch exc As Exception
			Throw LANVOVEXError(exc, "FillRs", gModuleName)
		End Try
	End Sub
	
	Public Function GetRecord(ByRef pChgSubPatId As Short) As Boolean
		Dim obj As dChargesSubPatternMaster
		
		Try
			obj = New dChargesSubPatternMaster
			rsMain = obj.GetRecord(pChgSubPatId, "")
			' Any nonzero row count counts as found; with no rows the function returns its default
			' False, and rsMain keeps the empty table.
			If rsMain.Rows.Count Then
				Call FillProperties()
				GetRecord = True
				Exit Function
			End If
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetRecord", gModuleName)
		Finally
			obj = Nothing
		End Try
	End Function
	
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		Dim obj As dChargesSubPatternMaster
		Dim drNew As DataRow
		
		Try
			
			obj = New dChargesSubPatternMaster
			
			If rsMain Is Nothing Then
				rsMain = New DataTable
				' CShort needs a numeric id; a value such as "abc" raises an error that is
				' rethrown through LANVOVEXError.
				GetRecord(CShort(chgSubPatId))
			End If
			
			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				drNew = rsMain.NewRow
				' Putting the new row at index 0 makes FillRs fill it rather than any loaded row.
				rsMain.Rows.InsertAt(drNew, 0)
			End If
			Call FillRs()
			
			InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "InsertUpdateRecord", gModuleName)
		Finally
			obj = Nothing
		End Try
		
	End Function
	
	Public Function IsExisting(ByVal pGradeId As Short) As Boolean
		Dim obj As dChargesSubPatternMaster
		Dim rsTemp As DataTable
		Try
			obj = New dChargesSubPatternMaster
			' The lookup uses the id passed in by the caller.
			rsTemp = obj.GetRecord(pGradeId, "")
			If rsTemp Is Nothing Then
				IsExisting = False
				Exit Function
			End If
			If rsTemp.Rows.Count = 0 Then
				IsExisting = False 'New Record
			Else
				IsExisting = True
			End If
		Catch exc As Exception
			Throw LANVOVEXError(exc, "IsExisting", gModuleName)
		Finally
		End Try
		
	End Function
	
	Public Function IsValid() As Boolean
		IsValid = True
		Try
			
			ErrorStr = ""
			
			' Both checks always run, so ErrorStr collects every message; an id of "0" fails here,
			' and a non-numeric id makes CDbl throw.
			If String.IsNullOrEmpty(chgSubPatId) OrElse CDbl(chgSubPatId) = 0 Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0216")
				IsValid = False : 
			End If
			
			If String.IsNullOrEmpty(chgSubPatDesc) OrElse chgSubPatDesc.Trim = "" Then
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0217")
				IsValid = False : 
			End If
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "IsValid", gModuleName)
		Finally
		End Try
	End Function
	
	Public Function GetList() As DataTable
		
		Try
			
			Dim obj As New dChargesSubPatternMaster
			GetList = obj.GetList()
			
		Catch exc As Exception
			Throw LANVOVEXError(exc, "GetList", gModuleName)
		Finally
		End Try
	End Function
End Class
