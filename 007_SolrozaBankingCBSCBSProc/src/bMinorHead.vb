' Business object for a minor head code and description, loaded from and saved through the CBSData
' dMinorHead class. GetRecord fills rsMain and then Code and Descr. InsertUpdateRecord makes sure
' rsMain has columns, adds a blank first row for inserts, copies the properties into row 0 and
' passes the table to the data class.
Option Strict Off
Option Explicit On
Public Class bMinorHead
	Inherits BusinessCommon
	
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMinorHead"
	
	
	''' <summary>
	''' Starts as an empty table with no columns; InsertUpdateRecord checks the column count to
	''' decide whether a schema still has to be loaded.
	''' </summary>
	Private rsMain As New DataTable
	Private mvarCode As Short
	Private mvarDescr As String
	
	Public Property Code() As Short
		Get
			Code = mvarCode
		End Get
		Set(ByVal Value As Short)
			mvarCode = Value
		End Set
	End Property
	
	Public Property Descr() As String
		Get
			Descr = mvarDescr
		End Get
		Set(ByVal Value As String)
			mvarDescr = Value
		End Set
	End Property
	
	
	Private Sub FillProperties()
		With rsMain
			Try
				
				Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
				Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
				
			Catch excep As Exception
				Throw LANVOVEXError(excep, "FillProperties", g_modName)
			End Try
		End With
	End Sub
	
	Private Sub FillRs()
		With rsMain
			Try
				
				' A zero Code and an empty Descr are stored as DBNull, the reverse of the mapping
				' in FillProperties.
				.Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
				.Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
				
			Catch excep As Exception
				Throw LANVOVEXError(excep, "FillRs", g_modName)
			End Try
		End With
	End Sub
	
	
	Public Function GetRecord(ByVal pCode As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
		Const PROCEDURE_NAME As String = "GetRecord"
		Dim MyDataFactory As New Solroza.Banking.CBS.CBSData.dMinorHead
		
		Try
			MyDataFactory = New Solroza.Banking.CBS.CBSData.dMinorHead
			
			rsMain = MyDataFactory.GetRecord(pCode)
			' A nonzero row count converts to True under Option Strict Off; with no rows the
			' result stays False and the properties keep their old values.
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecord = True
			End If
			
			
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
			
		End Try
		
		
	End Function
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
		Const PROCEDURE_NAME As String = "InsertUpdateRecord"
		
		Dim myDataObject As New Solroza.Banking.CBS.CBSData.dMinorHead
		Dim i As Boolean
		
		Try
			
			myDataObject = New Solroza.Banking.CBS.CBSData.dMinorHead
			
			
			' rsMain starts as a new table without columns, so it is loaded here for them.
			If rsMain Is Nothing OrElse rsMain.Columns.Count = 0 Then
				rsMain = New DataTable
				Call GetRecord(0)
			End If
			
			' The new row is inserted at index 0 rather than appended, because FillRs writes only
			' row 0; on update, row 0 is the row loaded by the last GetRecord.
			If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
				Dim dr As DataRow
				dr = rsMain.NewRow
				rsMain.Rows.InsertAt(dr, 0)
			End If
			Call FillRs()
			i = myDataObject.InsertUpdateRecord(rsMain)
			myDataObject = Nothing
			InsertUpdateRecord = i
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
		End Try
		
		
	End Function
	
	Public Function GetListByChallano(ByVal intChallano As Short) As DataTable
		Const PROCEDURE_NAME As String = "GetListByChallano"
		Dim myDataObject As New Solroza.Banking.CBS.CBSData.dMinorHead
    Dim rsTmp As New DataTable
		
		Try
			
			
			myDataObject = New Solroza.Banking.CBS.CBSData.dMinorHead
			rsTmp = myDataObject.GetListByChallano(intChallano)
			
			
			' Callers get Nothing rather than an empty table when nothing matches, so they must
			' check for Nothing before using the result.
			If rsTmp.Rows.Count <> 0 Then
				GetListByChallano = rsTmp
			Else
				myDataObject = Nothing
				GetListByChallano = Nothing
			End If
			
		Catch excep As Exception
			Throw LANVOVEXError(excep, PROCEDURE_NAME, g_modName)
			
		End Try
		
	End Function
	
	
End Class
