' Holds one denomination-parameter row in rsMain and moves it between these properties and the
' dDenoParameters data layer. GetRecord loads a row by its Auto key and copies it into the
' properties. InsertUpdateRecord writes the properties back into rsMain and hands the table to the
' data layer. Failures are wrapped through LANVOVEXError with the method and module name and
' rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Utilities
imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bDenoParameters
    Inherits BusinessCommon
	Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bDenoParameters"
	
	Private mvarAuto As Short
	
	Private mvarCurrencyCode As String
	
	Private mvarSrNo As Integer
	
	Private mvarDenomination As Integer
	
	Private mvarStatus As Short
	
    Private mvarIsCoin As Short
    ''' <summary>
    ''' Starts empty, so an update-mode save has a row to write only after a GetRecord that found
    ''' one.
    ''' </summary>
    Dim rsMain As New DataTable
	
    Public Property Auto_Renamed() As Short
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Short)
            mvarAuto = Value
        End Set
    End Property
	
	
	Public Property CurrencyCode() As String
		Get
			CurrencyCode = mvarCurrencyCode
		End Get
		Set(ByVal Value As String)
			mvarCurrencyCode = Value
		End Set
	End Property
	
	
	Public Property SrNo() As Integer
		Get
			SrNo = mvarSrNo
		End Get
		Set(ByVal Value As Integer)
			mvarSrNo = Value
		End Set
	End Property
	
	
	Public Property Denomination() As Integer
		Get
			Denomination = mvarDenomination
		End Get
		Set(ByVal Value As Integer)
			mvarDenomination = Value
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
Public Property IsCoin() As Short
    Get
        IsCoin = mvarIsCoin
    End Get
    Set(ByVal Value As Short)
        mvarIsCoin = Value
    End Set
End Property


    ''' <summary>
    ''' Copies the first row into the fields, turning DBNull into 0 or an empty string. With Option
    ''' Strict Off, each value is converted on assignment. Rows(0) must exist.
    ''' </summary>
    Private Sub FillProperties()
        Try
			
            
            With rsMain
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                CurrencyCode = IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode"))
                SrNo = IIf(IsDBNull(.Rows(0)("SrNo")), 0, .Rows(0)("SrNo"))
                Denomination = IIf(IsDBNull(.Rows(0)("Denomination")), 0, .Rows(0)("Denomination"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                mvarIsCoin = IIf(IsDBNull(.Rows(0)("IsCoin")), 0, .Rows(0)("IsCoin"))
            
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Auto is never written here, so the row keeps whatever key it already has. An empty
    ''' CurrencyCode is stored as DBNull, which FillProperties reads back as an empty string.
    ''' </summary>
    Private Sub FillRs()
        Try
            
            With rsMain
                .Rows(0)("CurrencyCode") = IIf(CurrencyCode = "", System.DBNull.Value, CurrencyCode)
                .Rows(0)("SrNo") = SrNo
                .Rows(0)("Denomination") = Denomination
                .Rows(0)("Status") = Status
                .Rows(0)("IsCoin") = Me.IsCoin
            
            End With
        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
	''' <summary>
	''' When no row comes back, it returns False and leaves the properties as they were. rsMain
	''' still becomes the empty result.
	''' </summary>
	Public Function GetRecord(ByVal pAuto As Short) As Boolean
Dim vdbSCB As dDenoParameters
Try

vdbSCB = New dDenoParameters
        vdbSCB = New dDenoParameters
        rsMain = vdbSCB.GetRecord(pAuto, "", Nothing)
        If rsMain.Rows.Count <> 0 Then
            FillProperties()
            GetRecord = True
            Exit Function
        End If
        vdbSCB = Nothing


    Catch ex As Exception

        Throw LANVOVEXError(ex, "GetRecord", g_modName)
    End Try
End Function
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Dim vdbAcStatus As New dDenoParameters
        Try
            vdbAcStatus = New dDenoParameters
            ' For an insert, key 0 is fetched so rsMain takes the data layer's columns and NewRow
            ' has them. Any earlier loaded record is dropped.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            ' The new row is appended, but FillRs writes Rows(0), so they are the same row only
            ' when the lookup for key 0 returned no rows.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dbr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dbr)
            End If
            FillRs()
            InsertUpdateRecord = vdbAcStatus.InsertUpdateRecord(rsMain)
            ' Re-reads the row after saving, so the properties show whatever it holds once the
            ' data layer returns.
            FillProperties()
            vdbAcStatus = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
        End Try
	End Function
''' <summary>
''' Delegates to the data layer without touching rsMain or the properties.
''' </summary>
Public Function GetListByCurrencyCode(ByVal pCurrencyCode As String) As DataTable
    Dim dbCountry As dDenoParameters
    Try
        dbCountry = New dDenoParameters
        Return dbCountry.GetListByCurrencyCode(pCurrencyCode)
    Catch ex As Exception

        Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
    Finally
        dbCountry = Nothing
    End Try
End Function

End Class
