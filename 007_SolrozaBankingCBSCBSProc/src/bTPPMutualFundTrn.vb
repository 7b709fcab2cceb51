' Holds one mutual fund transaction record as public fields and moves it to and from the database
' through the dTPPMutualFundTrn data class. The two lookups fetch a DataTable into rsMain and,
' when it has rows, copy row 0 into the fields. InsertUpdateRecord writes the fields back into row
' 0 of that same table and hands the table to the data class, so an update acts on whichever
' record was last fetched. Each method except the constructor wraps any exception in LANVOVEXError
' with its own name and g_modName. With Option Strict Off, the Object results of IIf convert
' implicitly into the typed fields.
Option Strict Off
Option Explicit On
Imports iCBSBusiness.Utility.clsVoucher
Imports System.Data.SqlClient
Public Class bTppMutualFundTrn
    Inherits BusinessCommon
	
	''' <summary>
	''' Module name passed with every wrapped error so the failing class can be identified.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTppMutualFundTrn"
	'local variable(s) to hold property value(s)
	Public TrnDate As Object 'local copy
	Public AcNo As Double 'local copy
	Public DailyAuto As Integer 'local copy
	Public TPPAuto As Integer 'local copy
	Public IsCustomer As Boolean 'local copy
	Public CustNo As Integer 'local copy
	Public AgentCode As Integer 'local copy
	Public Company As Integer 'local copy
	Public FundScheme As Integer 'local copy
	Public FundDate As Object 'local copy
	Public Amount As Decimal 'local copy
	Public NoofUnits As Integer 'local copy
	Public NAVPRICE As Decimal 'local copy
	Public YieldBenchMark As Decimal 'local copy
	Public ActualYield As Decimal 'local copy
	Public EntryLoadChg As Decimal 'local copy
	Public ExitLoadChg As Decimal 'local copy
	Public Opr As Integer 'local copy
	Public Spr As Integer 'local copy
	Public Status As Byte 'local copy
	Public Authorised As Byte 'local copy
	
	''' <summary>
	''' Table from the last lookup or insert; FillProperties and FillRs both work on its row 0 only.
	''' </summary>
	Dim rsMain As DataTable
	''' <summary>
	''' Holds the blank row appended for an insert.
	''' </summary>
	Dim dr As DataRow
	Private Sub FillProperties()
		Try 
			' Only row 0 is read. A NULL column becomes 0 or False, but TrnDate stays DBNull.
			' Values go through Object, so a Status or Authorised value outside 0-255 throws and
			' is wrapped by LANVOVEXError.
			TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
			AcNo = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
			DailyAuto = IIf(IsDBNull(rsMain.Rows(0).Item("DailyAuto")), 0, rsMain.Rows(0).Item("DailyAuto"))
			TPPAuto = IIf(IsDBNull(rsMain.Rows(0).Item("TPPAuto")), 0, rsMain.Rows(0).Item("TPPAuto"))
			IsCustomer = IIf(IsDBNull(rsMain.Rows(0).Item("IsCustomer")), False, rsMain.Rows(0).Item("IsCustomer"))
			CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")), 0, rsMain.Rows(0).Item("CustNo"))
			AgentCode = IIf(IsDBNull(rsMain.Rows(0).Item("AgentCode")), 0, rsMain.Rows(0).Item("AgentCode"))
			Company = IIf(IsDBNull(rsMain.Rows(0).Item("Company")), 0, rsMain.Rows(0).Item("Company"))
			FundScheme = IIf(IsDBNull(rsMain.Rows(0).Item("FundScheme")), 0, rsMain.Rows(0).Item("FundScheme"))
			' Unlike TrnDate, a NULL FundDate becomes 0 here; FillRs turns it back into DBNull
			' because IsDate(0) is False.
			FundDate = IIf(IsDBNull(rsMain.Rows(0).Item("FundDate")), 0, rsMain.Rows(0).Item("FundDate"))
			Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
			NoofUnits = IIf(IsDBNull(rsMain.Rows(0).Item("NoofUnits")), 0, rsMain.Rows(0).Item("NoofUnits"))
			NAVPRICE = IIf(IsDBNull(rsMain.Rows(0).Item("NAVPRICE")), 0, rsMain.Rows(0).Item("NAVPRICE"))
			YieldBenchMark = IIf(IsDBNull(rsMain.Rows(0).Item("YieldBenchMark")), 0, rsMain.Rows(0).Item("YieldBenchMark"))
			ActualYield = IIf(IsDBNull(rsMain.Rows(0).Item("ActualYield")), 0, rsMain.Rows(0).Item("ActualYield"))
			EntryLoadChg = IIf(IsDBNull(rsMain.Rows(0).Item("EntryLoadChg")), 0, rsMain.Rows(0).Item("EntryLoadChg"))
			ExitLoadChg = IIf(IsDBNull(rsMain.Rows(0).Item("ExitLoadChg")), 0, rsMain.Rows(0).Item("ExitLoadChg"))
			Opr = IIf(IsDBNull(rsMain.Rows(0).Item("Opr")), 0, rsMain.Rows(0).Item("Opr"))
			Spr = IIf(IsDBNull(rsMain.Rows(0).Item("Spr")), 0, rsMain.Rows(0).Item("Spr"))
			Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
			Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub
	
	''' <summary>
	''' Copies the fields into row 0 of rsMain, so rsMain must already hold at least one row or
	''' Rows(0) throws.
	''' </summary>
	Private Sub FillRs()
		Try 
			With rsMain
				' IIf evaluates both branches, but only the condition decides the value; OrElse
				' stops at the first true test.
				.Rows(0).Item("TrnDate") = IIf(IsNothing(TrnDate) OrElse IsDBNull(TrnDate) OrElse Not IsDate(TrnDate), DBNull.Value, TrnDate)
				.Rows(0).Item("Acno") = AcNo
				.Rows(0).Item("DailyAuto") = DailyAuto
				.Rows(0).Item("TPPAuto") = TPPAuto
				.Rows(0).Item("IsCustomer") = IsCustomer
				.Rows(0).Item("CustNo") = CustNo
				.Rows(0).Item("AgentCode") = AgentCode
				.Rows(0).Item("Company") = Company
				.Rows(0).Item("FundScheme") = FundScheme
				.Rows(0).Item("FundDate") = IIf(IsNothing(FundDate) OrElse IsDBNull(FundDate) OrElse Not IsDate(FundDate), DBNull.Value, FundDate)
				.Rows(0).Item("Amount") = Amount
				.Rows(0).Item("NoofUnits") = NoofUnits
				.Rows(0).Item("NAVPRICE") = NAVPRICE
				.Rows(0).Item("YieldBenchMark") = YieldBenchMark
				.Rows(0).Item("ActualYield") = ActualYield
				.Rows(0).Item("EntryLoadChg") = EntryLoadChg
				.Rows(0).Item("ExitLoadChg") = ExitLoadChg
				.Rows(0).Item("Opr") = Opr
				.Rows(0).Item("Spr") = Spr
				.Rows(0).Item("Status") = Status
				.Rows(0).Item("Authorised") = Authorised
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub
	
	''' <summary>
	''' Returns True only when the data class returns at least one row; with no rows it returns
	''' False and the fields keep their earlier values. sQuery is passed by reference to the data
	''' class unchanged here.
	''' </summary>
	Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
            rsMain = rsTemp.GetRecordByDailyAuto(pDailyAuto, pTrnDate, sQuery)
			' The row count converts to Boolean, so any count other than 0 counts as found.
			If rsMain.Rows.Count Then
				FillProperties()
				GetRecordByDailyAuto = True
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
		Finally
			rsTemp = Nothing
		End Try
	End Function

    ''' <summary>
    ''' The first argument is named pDailyAuto but is passed as the TPPAuto lookup key.
    ''' </summary>
    Public Function GetRecordByTPPAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
            rsMain = rsTemp.GetRecordByTPPAuto(pDailyAuto, pTrnDate, sQuery)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordByTPPAuto = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByTPPAuto", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the fields and returns the data class result; UpdateMode is only read here, not
    ''' changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
		Dim rsTemp As Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
		Try 
			rsTemp = New Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
			' For an insert, or when nothing was loaded yet, a lookup with key 0 loads a table
			' with the needed columns and a blank row is appended to it.
			If rsMain Is Nothing Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
				GetRecordByDailyAuto(0, Nothing)
				dr = rsMain.NewRow
				rsMain.Rows.Add(dr)
			End If
			' Fields are copied in only after rsMain is sure to exist.
			FillRs()
			InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)
			rsTemp = Nothing
			' After a successful save the fields are re-read from row 0, so they match whatever
			' the data class left there.
			If InsertUpdateRecord Then
				FillProperties()
			End If
			Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		Finally
			rsTemp = Nothing
		End Try
    End Function

    ''' <summary>
    ''' Returns the data class list directly; neither rsMain nor the fields are touched.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim rsTemp As Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
        Try
            rsTemp = New Solroza.Banking.CBS.CBSData.dTPPMutualFundTrn
            GetList = rsTemp.GetList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            rsTemp = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Leaves rsMain as Nothing until a lookup or an insert fills it.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
