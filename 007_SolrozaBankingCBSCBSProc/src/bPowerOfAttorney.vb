' Business-layer wrapper for one power-of-attorney record on an account: it keeps the record's
' columns as properties and moves them to and from row 0 of a DataTable obtained from
' dPowerOfAttorney. GetRecord loads rsMain and fills the properties, FillRs copies the properties
' back into the row, and InsertUpdateRecord hands the table to the data layer. Updates therefore
' depend on a prior successful GetRecord, since rsMain is only set there. Every public method
' rethrows failures through LANVOVEXError, tagged with its own name and the module name.
#Region "Imports..."

Imports System
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

#End Region

Public Class bPowerOfAttorney : Inherits BusinessCommon

#Region "Class Level Variables..."
	''' <summary>
	''' Module name passed with every rethrown error so failures can be traced to this class.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPowerOfAttorney"

	Private mvarAuto As Integer ' local copy
	Private mvarBranchCode As Integer ' local copy
	Private mvarAcno As Double ' local copy
	Private mvarName As String ' local copy
	Private mvarLimit As Decimal ' local copy
	Private mvarDesignation As String ' local copy
	''' <summary>
	''' Date-like fields are held as Object because FillProperties stores them as strings and FillRs
	''' converts them back through FormatDateForDB.
	''' </summary>
	Private mvarCreatedOn As Object ' local copy
	Private mvarModifiedOn As Object ' local copy
	Private mvarFlag As Integer ' local copy
	Private mvarExpiryDate As Object ' local copy
	Private mvarStatus As Short ' local copy
	Private mvarEffectiveDate As Object
	''' <summary>
	''' Table from the most recent GetRecord; FillProperties, FillRs and ReversePowerOfAttorney all
	''' work on its row 0, shared through dr.
	''' </summary>
	Private rsMain As DataTable
	Private dr As DataRow
#End Region

#Region "Properties..."
	Public Property Status() As Short
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Short)
			mvarStatus = Value
		End Set
	End Property
	Public Property AutoID() As Integer
		Get
			AutoID = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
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
	Public Property Name() As String
		Get
			Name = mvarName
		End Get
		Set(ByVal Value As String)
			mvarName = Value
		End Set
	End Property
	Public Property Limit() As Decimal
		Get
			Limit = mvarLimit
		End Get
		Set(ByVal Value As Decimal)
			mvarLimit = Value
		End Set
	End Property
	Public Property Designation() As String
		Get
			Designation = mvarDesignation
		End Get
		Set(ByVal Value As String)
			mvarDesignation = Value
		End Set
	End Property
	Public Property CreatedOn() As Object
		Get
			CreatedOn = mvarCreatedOn
		End Get
		Set(ByVal Value As Object)
			mvarCreatedOn = Value
		End Set
	End Property
	Public Property ModifiedOn() As Object
		Get
			ModifiedOn = mvarModifiedOn
		End Get
		Set(ByVal Value As Object)
			mvarModifiedOn = Value
		End Set
	End Property
	Public Property Flag() As Integer
		Get
			Flag = mvarFlag
		End Get
		Set(ByVal Value As Integer)
			mvarFlag = Value
		End Set
	End Property
	Public Property ExpiryDate() As Object
		Get
			ExpiryDate = mvarExpiryDate
		End Get
		Set(ByVal Value As Object)
			mvarExpiryDate = Value
		End Set
	End Property
	Public Property EffectiveDate() As Object
		Get
			EffectiveDate = mvarEffectiveDate
		End Get
		Set(ByVal Value As Object)
			mvarEffectiveDate = Value
		End Set
	End Property
#End Region

	Private Sub FillProperties()
		Try
			' Numeric columns are joined with "" so a DBNull becomes an empty string and Val
			' yields 0; for example a null Limit reads back as 0 and a null date as "".
			dr = rsMain.Rows(0)
			AutoID = Val(dr.Item("Auto") & "")
			BranchCode = Val(dr.Item("BranchCode") & "")
			Acno = Val(dr.Item("Acno") & "")
			Name = dr.Item("Name").ToString()
			Limit = Val(dr.Item("Limit") & "")
			Designation = dr.Item("Designation").ToString()
			CreatedOn = dr.Item("CreatedOn").ToString()
			ModifiedOn = dr.Item("ModifiedOn").ToString()
			Flag = Val(dr.Item("Flag") & "")
			ExpiryDate = dr.Item("ExpiryDate").ToString()
			EffectiveDate = dr.Item("EffectiveDate").ToString()
			Status = Val(dr.Item("Status") & "")
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub
	''' <summary>
	''' Empty strings and a zero Limit or Flag are written as DBNull, so a Limit of 0 is saved as
	''' null and reads back as 0.
	''' </summary>
	Private Sub FillRs()
		Try
			dr = rsMain.Rows(0)
			dr.Item("Auto") = AutoID
			dr.Item("BranchCode") = BranchCode
			dr.Item("Acno") = Acno
			dr.Item("Name") = IIf(Name = "", DBNull.Value, Name)
			dr.Item("Limit") = IIf(Limit = 0, DBNull.Value, Limit)
			dr.Item("Designation") = IIf(Designation = "", DBNull.Value, Designation)
			dr.Item("CreatedOn") = FormatDateForDB(CreatedOn)
			dr.Item("ModifiedOn") = FormatDateForDB(ModifiedOn)
			dr.Item("Flag") = IIf(Flag = 0, DBNull.Value, Flag)
			dr.Item("ExpiryDate") = FormatDateForDB(ExpiryDate)
			dr.Item("EffectiveDate") = FormatDateForDB(EffectiveDate)
			dr.Item("Status") = Status
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub

	Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer) As Boolean
		Try
			With New dPowerOfAttorney
				rsMain = .GetRecord(pBranchCode, RecordNumber, Nothing)
				' A nonzero row count converts to True; with no rows the result stays False and
				' the properties keep their earlier values.
				If rsMain.Rows.Count Then
					FillProperties()
					GetRecord = True
				End If
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", g_modName)
		End Try
	End Function

#Region "InsertUpdateRecord..."
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		Try
			With New dPowerOfAttorney()
				If UpdateMode = DataUpdateEnum.Insert Then
					' Reloads rsMain by branch with record number 0 and appends a fresh row to it.
					Call GetRecord(mvarBranchCode, 0)
					dr = rsMain.NewRow()
					rsMain.Rows.Add(dr)
				End If
				' FillRs writes into row 0 of rsMain.
				FillRs()
				InsertUpdateRecord = .InsertUpdateRecord(rsMain)
				' Re-reads the properties from row 0 after the save.
				FillProperties()
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		End Try
	End Function
#End Region

	''' <summary>
	''' Pass-through to the data layer; the table is returned unchanged.
	''' </summary>
	Public Function GetList(ByRef Acno As Double) As DataTable
		Try
			Dim o As DataTable
			With New dPowerOfAttorney
				o = .GetList(Acno)
				GetList = o
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", g_modName)
		End Try
	End Function


	Public Function RemoveContents(ByRef AcnoID As Double) As Boolean
		Try
			' No work happens here beyond delegating and wrapping errors.
			Return New dPowerOfAttorney().RemoveContents(AcnoID)
		Catch ex As Exception
			Throw LANVOVEXError(ex, "RemoveContents", g_modName)
		End Try
	End Function


	Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
		Try
			With New dPowerOfAttorney
				DeleteRecord = .DeleteRecord(pBranchCode, lgAuto)
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
		End Try
	End Function

	''' <summary>
	''' Each history row names a record (BranchCode, FirstCode), a column ordinal (FieldCode) and an
	''' OldValue. History rows whose record is not found, or whose FieldCode matches no column, are
	''' skipped. The result is True whenever no exception occurs.
	''' </summary>
	Public Function ReversePowerOfAttorney(ByRef rsHist As DataTable) As Boolean
		Try
			Dim Fld As Short
			Dim dr1 As DataRow
			With New dPowerOfAttorney
				ReversePowerOfAttorney = True
				If rsHist.Rows.Count > 0 Then
					For Each dr1 In rsHist.Rows
						If GetRecord(dr1.Item("BranchCode"), dr1.Item("FirstCode")) Then
							' FieldCode is compared with each column index, so FieldCode 3
							' restores the fourth column of the loaded row.
							For Fld = 0 To rsMain.Columns.Count - 1
								If dr1.Item("FieldCode") = Fld Then
									' An OldValue of "NEW RECORD", in any case and with
									' surrounding spaces ignored, sets Status to 9 instead of
									' restoring a value.
									If UCase(Trim(dr1.Item("OldValue") & "")) = "NEW RECORD" Then
										rsMain.Rows(0).Item("Status") = 9
									Else
										rsMain.Rows(0).Item(Fld) = dr1.Item("OldValue")
									End If
									' Saved once per history row, so several rows for one record
									' cause several saves, each starting from a fresh GetRecord.
									.InsertUpdateRecord(rsMain)
									Exit For
								End If
							Next
						End If
					Next
				End If
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "ReversePowerOfAttorney", g_modName)
		End Try
	End Function

	''' <summary>
	''' Delegates to the data layer with the account and date and returns its table as is.
	''' </summary>
	Public Function GetValidPOAList(ByVal pAcNo As Double, ByVal pWDate As Date) As DataTable
		Try
			Dim rsList As DataTable
			With New dPowerOfAttorney
				rsList = .GetValidPOAList(pAcNo, pWDate)
				GetValidPOAList = rsList
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetValidPOAList", g_modName)
		End Try
	End Function
End Class
