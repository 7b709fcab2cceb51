' Loads, maps and saves one inward clearing file record, and passes list, cheque and account
' queries through to the dInwardClearingFile data class. GetRecord fills rsMain from the data
' layer and copies its first row into the properties. InsertUpdateRecord copies the properties
' back into that first row and hands the whole table to the data layer. rsMain is the state these
' steps share: an update relies on an earlier GetRecord having loaded the row, while an insert
' first reloads the table for id 0 and adds a new row. Each data-layer failure is rethrown through
' LANVOVEXError with a method name.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bInwardClearingFile
	Inherits BusinessCommon
	''' <summary>
	''' Module name passed to LANVOVEXError, so wrapped errors name this class along with the failing
	''' method.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bInwardClearingFile"

	Private mvarAuto As Integer
	Private mvarClgHouseId As Integer
	Private mvarFileData As String
	Private mvarClgBankCityCd As Integer
	Private mvarClgBankCd As Integer
	Private mvarClgBrCd As Integer
	Private mvarOWNBrCityCd As Integer
	Private mvarOWNBankCd As Integer
	Private mvarOWNBrCd As Integer
	''' <summary>
	''' A null FLDATE column is held here as Date.MinValue by FillProperties, and FillRs writes
	''' DBNull back when IsDateNull reports the date as null.
	''' </summary>
	Private mvarFLDATE As Date
	Private mvarFLAMT As Decimal
	Private mvarFLCHQNO As Integer
	Private mvarFLRBICD As Double
	Private mvarFLTRNCD As Integer
	Private mvarFLACNO As Double
	Private mvarFLBLK As Double
	Private mvarAcNo As Double
	Private mvarStatus As Integer
	Private mvarPosted As Integer
	Private mvarMultipleAcNos As String
	Private mvarRemarks As String
	Private mvarBranchCode As Integer
	
	
	''' <summary>
	''' Table from the last GetRecord call, shared by FillProperties, FillRs and InsertUpdateRecord.
	''' Only its first row is read into or written from the properties.
	''' </summary>
	Private rsMain As DataTable
	''' <summary>
	''' Row added to rsMain by InsertUpdateRecord for an insert. FillRs does not use it and always
	''' addresses Rows(0) instead.
	''' </summary>
	Private dr As DataRow
	
	Public Property AutoId() As Integer
		Get
			AutoId = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	
	Public Property ClgHouseId() As Integer
		Get
			ClgHouseId = mvarClgHouseId
		End Get
		Set(ByVal Value As Integer)
			mvarClgHouseId = Value
		End Set
	End Property

	Public Property FileData() As String
		Get
			FileData = mvarFileData
		End Get
		Set(ByVal Value As String)
			mvarFileData = Value
		End Set
	End Property
	
	Public Property ClgBankCityCd() As Integer
		Get
			ClgBankCityCd = mvarClgBankCityCd
		End Get
		Set(ByVal Value As Integer)
			mvarClgBankCityCd = Value
		End Set
	End Property
	
	Public Property ClgBankCd() As Integer
		Get
			ClgBankCd = mvarClgBankCd
		End Get
		Set(ByVal Value As Integer)
			mvarClgBankCd = Value
		End Set
	End Property
	
	Public Property ClgBrCd() As Integer
		Get
			ClgBrCd = mvarClgBrCd
		End Get
		Set(ByVal Value As Integer)
			mvarClgBrCd = Value
		End Set
	End Property
	
	Public Property OWNBrCityCd() As Integer
		Get
			OWNBrCityCd = mvarOWNBrCityCd
		End Get
		Set(ByVal Value As Integer)
			mvarOWNBrCityCd = Value
		End Set
	End Property
	
	Public Property OWNBankCd() As Integer
		Get
			OWNBankCd = mvarOWNBankCd
		End Get
		Set(ByVal Value As Integer)
			mvarOWNBankCd = Value
		End Set
	End Property
	
	Public Property OWNBrCd() As Integer
		Get
			OWNBrCd = mvarOWNBrCd
		End Get
		Set(ByVal Value As Integer)
			mvarOWNBrCd = Value
		End Set
	End Property
	
	Public Property FLDATE() As Date
		Get
			FLDATE = mvarFLDATE
		End Get
		Set(ByVal Value As Date)
			mvarFLDATE = Value
		End Set
	End Property
	
	Public Property FLAMT() As Decimal
		Get
			FLAMT = mvarFLAMT
		End Get
		Set(ByVal Value As Decimal)
			mvarFLAMT = Value
		End Set
	End Property
	
	Public Property FLCHQNO() As Integer
		Get
			FLCHQNO = mvarFLCHQNO
		End Get
		Set(ByVal Value As Integer)
			mvarFLCHQNO = Value
		End Set
	End Property
	
	Public Property FLRBICD() As Double
		Get
			FLRBICD = mvarFLRBICD
		End Get
		Set(ByVal Value As Double)
			mvarFLRBICD = Value
		End Set
	End Property
	
	Public Property FLTRNCD() As Integer
		Get
			FLTRNCD = mvarFLTRNCD
		End Get
		Set(ByVal Value As Integer)
			mvarFLTRNCD = Value
		End Set
	End Property
	
	Public Property FLACNO() As Double
		Get
			FLACNO = mvarFLACNO
		End Get
		Set(ByVal Value As Double)
			mvarFLACNO = Value
		End Set
	End Property
	
	Public Property FLBLK() As Double
		Get
			FLBLK = mvarFLBLK
		End Get
		Set(ByVal Value As Double)
			mvarFLBLK = Value
		End Set
	End Property
	
	Public Property AcNo() As Double
		Get
			AcNo = mvarAcNo
		End Get
		Set(ByVal Value As Double)
			mvarAcNo = Value
		End Set
	End Property
	
	Public Property Status() As Integer
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Integer)
			mvarStatus = Value
		End Set
	End Property
	
	Public Property Posted() As Integer
		Get
			Posted = mvarPosted
		End Get
		Set(ByVal Value As Integer)
			mvarPosted = Value
		End Set
	End Property

	Public Property MultipleAcNos() As String
		Get
			MultipleAcNos = mvarMultipleAcNos
		End Get
		Set(ByVal Value As String)
			mvarMultipleAcNos = Value
		End Set
	End Property

	Public Property Remarks() As String
		Get
			Remarks = mvarRemarks
		End Get
		Set(ByVal Value As String)
			mvarRemarks = Value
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

	
	Private Sub FillProperties()
		
		Dim TmpRow As DataRow
		
		Try
			
			' Only the first row is mapped. An empty table makes Rows(0) throw, and the error is
			' rethrown through LANVOVEXError.
			TmpRow = rsMain.Rows(0)
			
			' Appending "" turns DBNull into an empty string, and Val("") is 0, so null numeric
			' columns become 0. Val also reads only a leading number, so "12abc" gives 12.
			AutoId = Val(TmpRow.Item("Auto") & "")  'Primary Key
			ClgHouseId = Val(TmpRow.Item("ClgHouseId") & "")
			FileData = TmpRow.Item("FileData") & ""
			ClgBankCityCd = Val(TmpRow.Item("ClgBankCityCd") & "")
			ClgBankCd = Val(TmpRow.Item("ClgBankCd") & "")
			ClgBrCd = Val(TmpRow.Item("ClgBrCd") & "")
			OWNBrCityCd = Val(TmpRow.Item("OWNBrCityCd") & "")
			OWNBankCd = Val(TmpRow.Item("OWNBankCd") & "")
			OWNBrCd = Val(TmpRow.Item("OWNBrCd") & "")
			' IIf evaluates both branches, which is harmless here because reading the column twice
			' has no side effect.
			FLDATE = IIf(IsDBNull(TmpRow.Item("FLDATE")), Date.MinValue, TmpRow.Item("FLDATE"))
			FLAMT = Val(TmpRow.Item("FLAMT") & "")
			FLCHQNO = Val(TmpRow.Item("FLCHQNO") & "")
			FLRBICD = Val(TmpRow.Item("FLRBICD") & "")
			FLTRNCD = Val(TmpRow.Item("FLTRNCD") & "")
			FLACNO = Val(TmpRow.Item("FLACNO") & "")
			FLBLK = Val(TmpRow.Item("FLBLK") & "")
			AcNo = Val(TmpRow.Item("AcNo") & "")
			Status = Val(TmpRow.Item("Status") & "")
			Posted = Val(TmpRow.Item("Posted") & "")
			MultipleAcNos = TmpRow.Item("MultipleAcNos") & ""
			Remarks = TmpRow.Item("Remarks") & ""
			BranchCode = Val(TmpRow.Item("BranchCode") & "")

			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "FillProperties", g_modName)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' Mirrors FillProperties column for column, writing into Rows(0) of rsMain. That row is the
	''' record loaded by GetRecord for an update, or the newly added row for an insert when the
	''' reloaded table came back empty. The Auto key is written too, so AutoId must hold the
	''' record's id on update.
	''' </summary>
	Private Sub FillRs()
		
		Dim TmpRow As DataRow
		Try
			
			TmpRow = rsMain.Rows(0)
			
			TmpRow.Item("Auto") = AutoId  'Primary Key
			TmpRow.Item("ClgHouseId") = ClgHouseId
			' Only FileData and FLDATE turn an empty value into DBNull. MultipleAcNos and Remarks
			' are written as they stand, so an empty string stays an empty string.
			TmpRow.Item("FileData") = IIf(FileData = "", Convert.DBNull, FileData)
			TmpRow.Item("ClgBankCityCd") = ClgBankCityCd
			TmpRow.Item("ClgBankCd") = ClgBankCd
			TmpRow.Item("ClgBrCd") = ClgBrCd
			TmpRow.Item("OWNBrCityCd") = OWNBrCityCd
			TmpRow.Item("OWNBankCd") = OWNBankCd
			TmpRow.Item("OWNBrCd") = OWNBrCd
			TmpRow.Item("FLDATE") = IIf(IsDateNull(FLDATE), Convert.DBNull, FLDATE)
			TmpRow.Item("FLAMT") = FLAMT
			TmpRow.Item("FLCHQNO") = FLCHQNO
			TmpRow.Item("FLRBICD") = FLRBICD
			TmpRow.Item("FLTRNCD") = FLTRNCD
			TmpRow.Item("FLACNO") = FLACNO
			TmpRow.Item("FLBLK") = FLBLK
			TmpRow.Item("AcNo") = AcNo
			TmpRow.Item("Status") = Status
			TmpRow.Item("Posted") = Posted
			TmpRow.Item("MultipleAcNos") = MultipleAcNos
			TmpRow.Item("Remarks") = Remarks
			TmpRow.Item("BranchCode") = BranchCode
			
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "FillRs", g_modName)
		End Try
		
	End Sub
	
	''' <summary>
	''' The id is a Short, so ids outside -32768..32767 cannot be passed in. It is widened to
	''' Integer for the data-layer call. Returns True and fills the properties when a row comes
	''' back. It returns False for an empty table, and also when the data layer returns Nothing,
	''' because the result is then never assigned.
	''' </summary>
	Public Function GetRecord(ByVal lngAutoId As Short) As Boolean
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
		Dim lngAuto As Integer

		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			lngAuto = lngAutoId
			
			rsMain = objData.GetRecord(lngAuto, Nothing)
			lngAutoId = lngAuto
			
			If Not rsMain Is Nothing Then
				' Rows.Count is used as a Boolean: any nonzero count is True, so one or more rows
				' count as found.
				If rsMain.Rows.Count Then
					FillProperties()
					GetRecord = True
				Else
					GetRecord = False
				End If
			End If
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetRecord", g_modName)
		Finally
			objData = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Returns the table the data layer gives for id 0 as is, without touching rsMain or the
	''' properties. InsertUpdateRecord uses the same id-0 call to obtain a table to add a new row
	''' to.
	''' </summary>
	Public Function GetStructure() As DataTable
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			
			GetStructure = objData.GetRecord(0, Nothing)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetRecord", g_modName)
		Finally
			objData = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Call order matters: for an update, GetRecord must have loaded rsMain first, and the set
	''' properties then overwrite its first row. If rsMain is still Nothing, the call is treated as
	''' an insert whatever UpdateMode says.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		
		Try

			Dim objData As New Solroza.Banking.CBS.CBSData.dInwardClearingFile

			If rsMain Is Nothing OrElse UpdateMode = DataUpdateEnum.Insert Then
				'All this condition will be executed while inserting a record
				GetRecord(0)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
			End If

			FillRs()
			' The whole rsMain table goes to the data layer, not just the filled row. The Boolean
			' result is the data layer's own.
			InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
		End Try
		
	End Function
	
	''' <summary>
	''' Saves a caller-built table directly, bypassing the properties, rsMain and FillRs.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
		
		Try
			
			Dim objData As New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			
			InsertUpdateRecord = objData.InsertUpdateRecord(dt)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "InsertUpdateRecord", g_modName)
		End Try
		
	End Function
	
	''' <summary>
	''' Thin pass-through. The second overload sends the status along as well, and neither touches
	''' rsMain.
	''' </summary>
	Public Function GetList(ByVal lngClgId As Long) As DataTable
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			
			GetList = objData.GetList(lngClgId)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetList", g_modName)
		End Try
		
	End Function
	
	Public Function GetList(ByVal lngClgId As Long, ByVal Status As Integer) As DataTable
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			
			GetList = objData.GetList(lngClgId, Status)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetList", g_modName)
		End Try
		
	End Function
	 
	Public Function GetRecordForChequeNo(ByVal lngClgId As Long, ByVal ChequeNo As Integer, ByVal CityCode As Integer, ByVal SelfBankClg As Integer, ByVal SelfBrClg As Integer) As DataTable
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
		
		' Set before the Try so the result is Nothing if the data layer returns nothing.
		' Exceptions are rethrown rather than swallowed, so Nothing never signals a failure.
		GetRecordForChequeNo = Nothing
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			
			GetRecordForChequeNo = objData.GetRecordForChequeNo(lngClgId, ChequeNo, CityCode, SelfBankClg, SelfBrClg)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetRecordForChequeNo", g_modName)
		End Try
		
	End Function
	
	''' <summary>
	''' The AcNo parameter shadows the AcNo property inside this method, so the property and rsMain
	''' are left unchanged. The result is whatever dInwardClearingFile.UpdateAcNo returns, and False
	''' is kept only as the starting value.
	''' </summary>
	Public Function UpdateAcNo(ByVal intAuto As Integer, ByVal AcNo As Double, ByVal mParticulars As String, ByVal mTerminalId As Integer, ByVal pChqAlpha As String) As Boolean
		
		Dim RetVal As Boolean = False
		
		Try
			
			Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			RetVal = objData.UpdateAcNo(intAuto, AcNo, mParticulars, mTerminalId, pChqAlpha)
			objData = Nothing
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "UpdateAcNo", g_modName)
		End Try
		
		UpdateAcNo = RetVal
		
	End Function
	
	''' <summary>
	''' Same pattern as GetRecordForChequeNo without the cheque number: the result starts as
	''' Nothing, and the data layer's table or exception passes straight through.
	''' </summary>
	Public Function GetPendingChqList(ByVal lngClgId As Long, ByVal CityCode As Integer, ByVal SelfBankClg As Integer, ByVal SelfBrClg As Integer) As DataTable
		
		Dim objData As Solroza.Banking.CBS.CBSData.dInwardClearingFile
		
		GetPendingChqList = Nothing
		
		Try
			
			objData = New Solroza.Banking.CBS.CBSData.dInwardClearingFile
			
			GetPendingChqList = objData.GetPendingChqList(lngClgId, CityCode, SelfBankClg, SelfBrClg)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetPendingChqList", g_modName)
		End Try
		
	End Function
End Class
