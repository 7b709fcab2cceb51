' Business-layer wrapper around CBSData.dAgentAccountMapping for mappings between an agent and an
' account number. A single record is held in the DataTable rsMain. GetRecord loads it and copies
' its columns into the properties. InsertUpdateRecord copies the properties back into that same
' row and hands the table to the data object. An update therefore depends on an earlier GetRecord,
' while an insert builds its own row. The list, delete, authorise and reject methods call the data
' object directly and rethrow any exception through LANVOVEXError, tagged with the method name and
' g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bAgentAccountMapping
	Inherits BusinessCommon
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bAgentAccountMapping"
	Dim mvarAuto As Integer
	Dim mvarAgentId As Integer
    Dim mvarAgentName As String
	Dim mvarAcNo As Long
	Dim mvarStatus As Short
	Dim mvarEntryBy As Short
	''' <summary>
	''' Holds either the stored time value or DBNull.Value, because FillProperties copies a null
	''' column as DBNull rather than a default date.
	''' </summary>
	Dim mvarEntryTime As Object
	Dim mvarAuthorisedStatus As Short
	Dim mvarAuthorisedBy As Short
	Dim mvarAuthorisedTime As Object
	Dim mvarErrorStr As String

	''' <summary>
	''' State shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Only row 0 is read
	''' or written as the current record.
	''' </summary>
	Dim rsMain As DataTable = New DataTable
	Dim dr As DataRow

	Public Property ErrorStr() As String
		Get
			ErrorStr = mvarErrorStr
		End Get
		Set(ByVal Value As String)
			mvarErrorStr = Value
		End Set
	End Property

	Public Property Auto() As Integer
		Get
			Auto = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property

	Public Property AgentId() As Integer
		Get
			AgentId = mvarAgentId
		End Get
		Set(ByVal Value As Integer)
			mvarAgentId = Value
		End Set
	End Property

	Public Property AcNo() As Long
		Get
			AcNo = mvarAcNo
		End Get
		Set(ByVal Value As Long)
			mvarAcNo = Value
		End Set
	End Property

	Public Property Status() As Short
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Short)
			mvarStatus = Value
		End Set
	End Property

	Public Property EntryBy() As Short
		Get
			EntryBy = mvarEntryBy
		End Get
		Set(ByVal Value As Short)
			mvarEntryBy = Value
		End Set
	End Property

	Public Property EntryTime() As Object
		Get
			EntryTime = mvarEntryTime
		End Get
		Set(ByVal Value As Object)
			mvarEntryTime = Value
		End Set
	End Property

	Public Property AuthorisedBy() As Short
		Get
			AuthorisedBy = mvarAuthorisedBy
		End Get
		Set(ByVal Value As Short)
			mvarAuthorisedBy = Value
		End Set
	End Property

	Public Property AuthorisedTime() As Object
		Get
			AuthorisedTime = mvarAuthorisedTime
		End Get
		Set(ByVal Value As Object)
			mvarAuthorisedTime = Value
		End Set
	End Property

	Public Property AuthorisedStatus() As Short
		Get
			AuthorisedStatus = mvarAuthorisedStatus
		End Get
		Set(ByVal Value As Short)
			mvarAuthorisedStatus = Value
		End Set
	End Property

	''' <summary>
	''' Copies row 0 of rsMain into the properties, so it needs at least one row; GetRecord checks
	''' the row count before calling it. A null numeric column becomes 0, and a null time column
	''' stays DBNull. Auto is read here, but FillRs never writes it back.
	''' </summary>
	Private Sub FillProperties()
		Try
			With rsMain

				Auto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
				AgentId = IIf(IsDBNull(.Rows(0)("AgentId")), 0, .Rows(0)("AgentId"))
				AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo"))
				Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
				EntryBy = IIf(IsDBNull(.Rows(0)("EntryBy")), 0, .Rows(0)("EntryBy"))
				EntryTime = IIf(IsDBNull(.Rows(0)("EntryTime")), DBNull.Value, .Rows(0)("EntryTime"))
				AuthorisedStatus = IIf(IsDBNull(.Rows(0)("AuthorisedStatus")), 0, .Rows(0)("AuthorisedStatus"))
				AuthorisedBy = IIf(IsDBNull(.Rows(0)("AuthorisedBy")), 0, .Rows(0)("AuthorisedBy"))
				AuthorisedTime = IIf(IsDBNull(.Rows(0)("AuthorisedTime")), DBNull.Value, .Rows(0)("AuthorisedTime"))
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub

	''' <summary>
	''' Reverse of FillProperties. Each numeric property equal to 0 is written as DBNull, so Status
	''' = 0 is stored as null and reads back as 0 again. After a round trip, a zero and a null
	''' cannot be told apart. Both time fields are converted by GetDateForDB before storing.
	''' </summary>
	Private Sub FillRs()
		Dim oldFunctions As Solroza.General.clsFunctions
		Try
			With rsMain

				.Rows(0)("AgentId") = IIf(AgentId = 0, DBNull.Value, AgentId)
				.Rows(0)("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
				.Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
				.Rows(0)("EntryBy") = IIf(EntryBy = 0, DBNull.Value, EntryBy)
				.Rows(0)("EntryTime") = GetDateForDB(EntryTime)
				.Rows(0)("AuthorisedStatus") = IIf(AuthorisedStatus = 0, DBNull.Value, AuthorisedStatus)
				.Rows(0)("AuthorisedBy") = IIf(AuthorisedBy = 0, DBNull.Value, AuthorisedBy)
				.Rows(0)("AuthorisedTime") = GetDateForDB(AuthorisedTime)
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		Finally
			oldFunctions = Nothing
		End Try
	End Sub

	''' <summary>
	''' Replaces rsMain with the data object's result for the agent and account, passing sQuery and
	''' dt through unchanged. With one or more rows, it fills the properties from row 0 and returns
	''' True. With no rows, the properties keep their old values and False is returned. ErrorStr is
	''' cleared at the start of each call.
	''' </summary>
	Public Function GetRecord(ByVal pAgentId As Integer, ByVal pAcNo As Long, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As Boolean
		Dim obj As CBSData.dAgentAccountMapping
		Try
			ErrorStr = ""
			obj = New CBSData.dAgentAccountMapping
			rsMain = obj.GetRecord(pAgentId, pAcNo, sQuery, dt)
			' Under Option Strict Off, a nonzero row count converts to True, so any count of 1 or
			' more takes this branch.
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecord = True
			Else
				' Appends the Msg0401 common-resource text followed by a "|" separator, so that
				' messages can be joined in ErrorStr.
				ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0401") & "|"
				GetRecord = False
				Exit Function
			End If
			GetRecord = True
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", g_modName)
		Finally
			obj = Nothing
		End Try
	End Function

	''' <summary>
	''' In Insert mode, the table comes from a lookup with zero keys, and a new row is appended
	''' before FillRs runs. In any other mode, FillRs writes into row 0 of the table left by the
	''' last GetRecord. The data object's Boolean result is returned as is.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
		Dim obj As CBSData.dAgentAccountMapping
		Try
			obj = New CBSData.dAgentAccountMapping
			If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
				rsMain = New DataTable
				' The Boolean result is ignored. If nothing matches, the not-found message is
				' still appended to ErrorStr.
				GetRecord(0, 0)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
			End If
			FillRs()
			InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		Finally
			obj = Nothing
		End Try
	End Function

    ''' <summary>
    ''' Returns the data object's table for the branch code. pCondition is passed on as given.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, Optional ByVal pCondition As String = "") As DataTable
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            GetList = obj.GetList(pBranchCode, pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function GetTableStructure() As DataTable
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            GetTableStructure = obj.GetTableStructure()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableStructure", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data object's table for the agent id, with pCondition passed on as given.
    ''' </summary>
    Public Function GetAgentExistAccount(ByVal iAgentId As Integer, Optional ByVal pCondition As String = "") As DataTable
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            GetAgentExistAccount = obj.GetAgentExistAccount(iAgentId, pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentExistAccount", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data object's Boolean for deleting the agent's records under pCondition. It does
    ''' not touch rsMain or the properties.
    ''' </summary>
    Public Function DeleteRecordForAgent(ByVal iAgentId As Integer, Optional ByVal pCondition As String = "") As Boolean
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            DeleteRecordForAgent = obj.DeleteRecordForAgent(iAgentId, pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecordForAgent", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data object's table for authorisation, built only from pCondition.
    ''' </summary>
    Public Function GetGridForAuthorisation(Optional ByVal pCondition As String = "") As DataTable
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            GetGridForAuthorisation = obj.GetGridForAuthorisation(pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGridForAuthorisation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data object's table for the agent, as used on the authorisation side. pCondition
    ''' is passed on as given.
    ''' </summary>
    Public Function GetAgentExistAccountForAuthorise(ByVal iAgentId As Integer, Optional ByVal pCondition As String = "") As DataTable
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            GetAgentExistAccountForAuthorise = obj.GetAgentExistAccountForAuthorise(iAgentId, pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgentExistAccountForAuthorise", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Sends the authoriser id and time to the data object for the agent's records and returns its
    ''' result. The AuthorisedBy and AuthorisedTime properties are not used.
    ''' </summary>
    Public Function AuthorisRecordForAgent(ByVal iAgentId As Integer, ByVal iAuthorisedBy As Short, ByVal iAuthorisedTime As DateTime, Optional ByVal pCondition As String = "") As Boolean
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            AuthorisRecordForAgent = obj.AuthorisRecordForAgent(iAgentId, iAuthorisedBy, iAuthorisedTime, pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AuthorisRecordForAgent", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Takes the same arguments as AuthorisRecordForAgent but calls the data object's reject
    ''' method. The result is returned unchanged.
    ''' </summary>
    Public Function RejectRecordForAgent(ByVal iAgentId As Integer, ByVal iAuthorisedBy As Short, ByVal iAuthorisedTime As DateTime, Optional ByVal pCondition As String = "") As Boolean
        Try
            Dim obj As New CBSData.dAgentAccountMapping
            RejectRecordForAgent = obj.RejectRecordForAgent(iAgentId, iAuthorisedBy, iAuthorisedTime, pCondition)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecordForAgent", g_modName)
        End Try
    End Function

End Class
