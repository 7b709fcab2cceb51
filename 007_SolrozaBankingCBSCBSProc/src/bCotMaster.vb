' Keeps one counter, COTNumber, for each pair of originating and responding branch codes, and
' loads and saves its row through CBSData.dCotMaster. GetRecord loads the row into rsMain and
' copies it into the properties. InsertUpdateRecord copies the properties back into row 0 of
' rsMain and hands the table to the data layer. fGetNextCOTNumber reads the stored number, and
' fSetNextCOTNumber reads it, adds one and writes it back. Because rsMain is shared across these
' calls, the last record loaded is the one that gets written.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bCotMaster
	Inherits BusinessCommon
	
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCotMaster"
	
	Private mvarOrgBranchCode As Integer
    Public Property OrgBranchCode() As Integer
        Get
            Return mvarOrgBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarOrgBranchCode = Value
        End Set
    End Property

	Private mvarRespBranchCode As Integer
    Public Property RespBranchCode() As Integer
        Get
            Return mvarRespBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarRespBranchCode = Value
        End Set
    End Property

	Private mvarCOTNumber As Integer
    Public Property COTNumber() As Integer
        Get
            Return mvarCOTNumber
        End Get
        Set(ByVal Value As Integer)
            mvarCOTNumber = Value
        End Set
    End Property

	''' <summary>
	''' Holds the last table loaded by GetRecord or InsertUpdateRecord. FillProperties and FillRs
	''' only touch its first row.
	''' </summary>
	Private rsMain As DataTable


	
	Private Sub FillProperties()
        Try
            With rsMain
                ' A null column reads as 0, the same value FillRs turns back into DBNull, so a
                ' null survives a load and save unchanged.
                OrgBranchCode = IIf(IsDBNull(.Rows(0).Item("OrgBranchCode")) = True, 0, .Rows(0).Item("OrgBranchCode"))
                RespBranchCode = IIf(IsDBNull(.Rows(0).Item("RespBranchCode")) = True, 0, .Rows(0).Item("RespBranchCode"))
                COTNumber = IIf(IsDBNull(.Rows(0).Item("COTNumber")) = True, 0, .Rows(0).Item("COTNumber"))
            End With
        Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
	
	Private Sub FillRs()
        Try
            With rsMain
                ' Zero is written as DBNull, so a value of 0 in any of these properties is never
                ' stored as a number.
                .Rows(0).Item("OrgBranchCode") = IIf(OrgBranchCode = 0, System.DBNull.Value, OrgBranchCode)
                .Rows(0).Item("RespBranchCode") = IIf(RespBranchCode = 0, System.DBNull.Value, RespBranchCode)
                .Rows(0).Item("COTNumber") = IIf(COTNumber = 0, System.DBNull.Value, COTNumber)
            End With
        Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub
	
	Public Function GetRecord(ByVal pOrgBranchCode As Integer, ByVal pRespBranchCode As Integer) As Boolean
        Dim obj As CBSData.dCotMaster
        Try
            obj = New CBSData.dCotMaster
            rsMain = obj.GetRecord(pOrgBranchCode, pRespBranchCode, "")
            ' When no row is found, the properties keep their earlier values and the function
            ' returns its default of False.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function


	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim obj As New CBSData.dCotMaster
        Try
            ' If GetRecord was not called first, the row is looked up from the current
            ' OrgBranchCode and RespBranchCode property values.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                rsMain = obj.GetRecord(OrgBranchCode, RespBranchCode, "")
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' FillRs writes row 0, so the new row is placed first.
                rsMain.Rows.InsertAt(rsMain.NewRow(), 0)
            End If
            ' In Update mode on an empty table there is no row 0, so FillRs fails and the error is
            ' rethrown.
            FillRs()
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            obj = Nothing
        End Try

	End Function
	
	
	Public Function fGetNextCOTNumber(ByVal pOrgBranch As Integer, ByVal pRespBranch As Integer, ByRef pCOTNo As Integer) As Integer
		Try
			
			' Returns the stored number without advancing it, so a stored 41 gives 41 in both the
			' result and pCOTNo. When there is no row, pCOTNo is left unchanged.
			If GetRecord(pOrgBranch, pRespBranch) = True Then
				fGetNextCOTNumber = COTNumber
				pCOTNo = COTNumber
			Else
				fGetNextCOTNumber = 0
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "fGetNextCOTNumber", gModuleName)
		End Try
	End Function
	
	Public Function fSetNextCOTNumber(ByVal pOrgBranch As Integer, ByVal pRespBranch As Integer, ByRef pCOTNo As Integer) As Integer
		
		Try
			
			' A zero pCOTNo skips the update and returns 0. Any other value only lets the
			' increment run and is not itself used.
			If pCOTNo = 0 Then
				fSetNextCOTNumber = pCOTNo
				Exit Function
			End If
			
			If GetRecord(pOrgBranch, pRespBranch) = True Then
				' Increments the loaded value, so a stored 41 is saved as 42 and 42 is returned.
				' If the save fails, 0 is returned even though COTNumber already holds 42.
				COTNumber = COTNumber + 1
                If InsertUpdateRecord(DataUpdateEnum.Update) Then
                    fSetNextCOTNumber = COTNumber
                Else
                    fSetNextCOTNumber = 0
                End If
            Else
                fSetNextCOTNumber = 0
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "fSetNextCOTNumber", gModuleName)
		End Try
	End Function
	
	
	Public Function SaveAll() As Boolean
		
		Try
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "SaveAll", gModuleName)
		End Try
	End Function
End Class
