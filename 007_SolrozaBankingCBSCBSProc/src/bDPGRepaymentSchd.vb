' Holds one record of installment fields as typed properties and moves it between those properties
' and a DataTable returned by dDPGRePaymentSchd. GetRecord loads the table for a key and copies
' row 0 into the properties through FillProperties. InsertUpdateRecord copies the properties back
' into row 0 through FillRs and passes the whole table to the data layer. The two copy methods
' mirror each other: a null column loads as 0, "" or DBNull, and a 0 or "" property is written
' back as DBNull. rsMain is the state they share, so an update expects GetRecord to have filled it
' first.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bDPGRepaymentSchd
       Inherits BusinessCommon

       ''' <summary>
       ''' Passed with the method name to LANVOVEXError in every Catch block of this class.
       ''' </summary>
       Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDPGRepaymentSchd"
	Private mvarAuto As Integer ' Local copy
	Private mvarAcno As Double ' Local copy
	Private mvarGuaranteeNo As Integer ' Local copy
	Private mvarInstallmentNo As Short ' Local copy
	Private mvarInstallmentAmount As Decimal ' Local copy
	Private mvarInstallmentDueDate As Object ' Local copy
	Private mvarInstallmentPaidDate As Object ' Local copy
	Private mvarInstamentPaidBy As String ' Local copy
	Private mvarInstrumentNo As String ' Local copy
	''' <summary>
	''' Table last returned by the data layer. Every read and write goes through its row 0, and it
	''' is Nothing until GetRecord or InsertUpdateRecord sets it.
	''' </summary>
	Private rsMain As DataTable


	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property


	Public Property Acno() As Double
		Get
			Acno = mvarAcno
		End Get
		Set(ByVal Value As Double)
			mvarAcno = Value
		End Set
	End Property


	Public Property GuaranteeNo() As Integer
		Get
			GuaranteeNo = mvarGuaranteeNo
		End Get
		Set(ByVal Value As Integer)
			mvarGuaranteeNo = Value
		End Set
	End Property


	Public Property InstallmentNo() As Short
		Get
			InstallmentNo = mvarInstallmentNo
		End Get
		Set(ByVal Value As Short)
			mvarInstallmentNo = Value
		End Set
	End Property


	Public Property InstallmentAmount() As Decimal
		Get
			InstallmentAmount = mvarInstallmentAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarInstallmentAmount = Value
		End Set
	End Property


	Public Property InstallmentDueDate() As Object
		Get
			InstallmentDueDate = mvarInstallmentDueDate
		End Get
		Set(ByVal Value As Object)
			mvarInstallmentDueDate = Value
		End Set
	End Property


	Public Property InstallmentPaidDate() As Object
		Get
			InstallmentPaidDate = mvarInstallmentPaidDate
		End Get
		Set(ByVal Value As Object)
			mvarInstallmentPaidDate = Value
		End Set
	End Property


	Public Property InstamentPaidBy() As String
		Get
			InstamentPaidBy = mvarInstamentPaidBy
		End Get
		Set(ByVal Value As String)
			mvarInstamentPaidBy = Value
		End Set
	End Property


	Public Property InstrumentNo() As String
		Get
			InstrumentNo = mvarInstrumentNo
		End Get
		Set(ByVal Value As String)
			mvarInstrumentNo = Value
		End Set
	End Property


	Private Sub FillProperties()
		Try

			With rsMain
				' IIf evaluates both branches and returns Object. With Option Strict Off, that
				' Object is converted to each property's type, so a null Auto loads as 0.
				Auto_Renamed = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
				Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
				GuaranteeNo = IIf(IsDBNull(.Rows(0).Item("GuaranteeNo")), 0, .Rows(0).Item("GuaranteeNo"))
				InstallmentNo = IIf(IsDBNull(.Rows(0).Item("InstallmentNo")), 0, .Rows(0).Item("InstallmentNo"))
				InstallmentAmount = IIf(IsDBNull(.Rows(0).Item("InstallmentAmount")), 0, .Rows(0).Item("InstallmentAmount"))
				' Dates keep DBNull instead of a default value, so an unset date is still DBNull
				' when FillRs writes it back.
				InstallmentDueDate = IIf(IsDBNull(.Rows(0).Item("InstallmentDueDate")), DBNull.Value, .Rows(0).Item("InstallmentDueDate"))
				InstallmentPaidDate = IIf(IsDBNull(.Rows(0).Item("InstallmentPaidDate")), DBNull.Value, .Rows(0).Item("InstallmentPaidDate"))
				InstamentPaidBy = IIf(IsDBNull(.Rows(0).Item("InstamentPaidBy")), "", .Rows(0).Item("InstamentPaidBy"))
				InstrumentNo = IIf(IsDBNull(.Rows(0).Item("InstrumentNo")), "", .Rows(0).Item("InstrumentNo"))
			End With

		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub


	Private Sub FillRs()
		Try

			With rsMain
				' Zero maps to DBNull, the reverse of FillProperties. A null Acno loads as 0 and
				' is saved as DBNull again, so 0 and null are stored alike.
				.Rows(0).Item("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
				.Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
				.Rows(0).Item("GuaranteeNo") = IIf(GuaranteeNo = 0, DBNull.Value, GuaranteeNo)
				.Rows(0).Item("InstallmentNo") = IIf(InstallmentNo = 0, DBNull.Value, InstallmentNo)
				.Rows(0).Item("InstallmentAmount") = IIf(InstallmentAmount = 0, DBNull.Value, InstallmentAmount)
				' Dates are written exactly as held, so either DBNull or a date object goes
				' straight into the column.
				.Rows(0).Item("InstallmentDueDate") = InstallmentDueDate
				.Rows(0).Item("InstallmentPaidDate") = InstallmentPaidDate
				.Rows(0).Item("InstamentPaidBy") = IIf(InstamentPaidBy = "", DBNull.Value, InstamentPaidBy)
				.Rows(0).Item("InstrumentNo") = IIf(InstrumentNo = "", DBNull.Value, InstrumentNo)
			End With

		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub


	Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
		Dim lData As New dDPGRePaymentSchd

		Try

			lData = New dDPGRePaymentSchd
			rsMain = lData.GetRecord(pAuto, "", Nothing)

			' With no rows, the properties keep their old values and the function ends without a
			' Return, giving False, the Boolean default. rsMain still holds the empty table.
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				Return True
			End If

			lData = Nothing

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", g_modName)
		End Try
	End Function


	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
		Dim lData As New dDPGRePaymentSchd
		Dim bResult As Boolean

		Try

			lData = New dDPGRePaymentSchd
			' When no table is held yet, GetRecord(0) replaces rsMain with what the data layer
			' returns for key 0. If that table has a row, GetRecord also overwrites the properties
			' before FillRs reads them.
			If rsMain Is Nothing Then rsMain = New DataTable : GetRecord(0)
			' In insert mode a blank row is put first, as FillRs copies the properties into
			' row 0.
			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then rsMain.Rows.InsertAt(rsMain.NewRow(), 0)
			' In update mode this writes into row 0 as loaded by GetRecord, so row 0 must be the
			' record that GetRecord loaded.
			FillRs()

			' The whole table, not only row 0, is handed to the data layer, and its Boolean result
			' is what this method returns.
			bResult = lData.InsertUpdateRecord(rsMain)
			lData = Nothing

			Return bResult

		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		End Try
	End Function
End Class
