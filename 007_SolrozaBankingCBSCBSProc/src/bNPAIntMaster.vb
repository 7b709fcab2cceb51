' Holds one NPA interest record as properties and moves it between the database and callers
' through a new dNPAIntMaster data object made in each method. The loaders store a DataTable in
' rsMain, and FillProperties copies its first row into the fields, turning NULLs into 0, empty
' text or DBNull; getRecordTop loads from interestmaster rather than npaintmaster.
' InsertUpdateRecord runs FillRs to copy the fields back into row 0 and hands the table to the
' data layer. So an update relies on an earlier load in the same instance, while an insert builds
' its own row. Other queries work out account-level figures from npaintmaster without touching the
' loaded row, and every error is rethrown through LANVOVEXError with the method name.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic.Compatibility


Public Class bNPAIntMaster
	Inherits BusinessCommon

	''' <summary>
	''' Passed to LANVOVEXError with the method name on every rethrow.
	''' </summary>
	Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bNPAIntMaster"

	''' <summary>
	''' Backs Auto_Renamed, which maps to the "Auto" column and is also the key InsertUpdateRecord
	''' uses to load the table for a new row.
	''' </summary>
	Private mvarAuto As Integer 'local copy
	Private mvarAcno As Double 'local copy
	''' <summary>
	''' Date fields are Object so they can hold DBNull.Value for a NULL column; FillRs writes them
	''' back unchanged, with no zero-to-NULL mapping.
	''' </summary>
	Private mvarApplyDate As Object 'local copy
	Private mvarIntNature As Short 'local copy
	Private mvarAmount As Decimal 'local copy
	Private mvarEffDate As Object 'local copy
	Private mvarAmountRec As Decimal 'local copy
	Private mvarLastDtRec As Object 'local copy
	Private mvarReverseAmount As Decimal 'local copy
	Private mvarReverseDate As Object 'local copy
	Private mvarWaiveAmount As Decimal 'local copy
	Private mvarWaiveDate As Object 'local copy
	Private mvarNetAmount As Decimal 'local copy
	Private mvarParticular As String 'local copy
	Private mvarStatus As Short 'local copy
	Private mvarNormalDate As Object 'local copy

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property ApplyDate() As Object
        Get
            ApplyDate = mvarApplyDate
        End Get
        Set(ByVal Value As Object)
            mvarApplyDate = Value
        End Set
    End Property

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property IntNature() As Short
        Get
            IntNature = mvarIntNature
        End Get
        Set(ByVal Value As Short)
            mvarIntNature = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property EffDate() As Object
        Get
            EffDate = mvarEffDate
        End Get
        Set(ByVal Value As Object)
            mvarEffDate = Value
        End Set
    End Property

    Public Property AmountRec() As Decimal
        Get
            AmountRec = mvarAmountRec
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountRec = Value
        End Set
    End Property

    Public Property LastDtRec() As Object
        Get
            LastDtRec = mvarLastDtRec
        End Get
        Set(ByVal Value As Object)
            mvarLastDtRec = Value
        End Set
    End Property

    Public Property ReverseAmount() As Decimal
        Get
            ReverseAmount = mvarReverseAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarReverseAmount = Value
        End Set
    End Property

    Public Property ReverseDate() As Object
        Get
            ReverseDate = mvarReverseDate
        End Get
        Set(ByVal Value As Object)
            mvarReverseDate = Value
        End Set
    End Property

    Public Property WaiveAmount() As Decimal
        Get
            WaiveAmount = mvarWaiveAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarWaiveAmount = Value
        End Set
    End Property

    Public Property WaiveDate() As Object
        Get
            WaiveDate = mvarWaiveDate
        End Get
        Set(ByVal Value As Object)
            mvarWaiveDate = Value
        End Set
    End Property

    Public Property NetAmount() As Decimal
        Get
            NetAmount = mvarNetAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarNetAmount = Value
        End Set
    End Property

    Public Property Particular() As String
        Get
            Particular = mvarParticular
        End Get
        Set(ByVal Value As String)
            mvarParticular = Value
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

    Public Property NormalDate() As Object
        Get
            NormalDate = mvarNormalDate
        End Get
        Set(ByVal Value As Object)
            mvarNormalDate = Value
        End Set
    End Property

	''' <summary>
	''' Table last loaded by GetRecord, getRecordTop or InsertUpdateRecord; FillProperties and
	''' FillRs both work on its row 0, so it must hold at least one row before either runs.
	''' </summary>
	Private rsMain As DataTable
	''' <summary>
	''' Set by FillRs to row 0 of rsMain, and briefly by InsertUpdateRecord to the new row it adds.
	''' </summary>
	Private dr As DataRow

	Private Sub FillProperties()
		Try

			' IIf returns Object, and Option Strict Off lets it convert implicitly into each typed
			' property; a value that does not convert throws and is wrapped by the Catch below.
			Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
			Acno = IIf(IsDBNull(rsMain.Rows(0)("AcNo")), 0, rsMain.Rows(0)("AcNo"))
			ApplyDate = IIf(IsDBNull(rsMain.Rows(0)("ApplyDate")), System.DBNull.Value, rsMain.Rows(0)("ApplyDate"))
			IntNature = IIf(IsDBNull(rsMain.Rows(0)("IntNature")), 0, rsMain.Rows(0)("IntNature"))
			Amount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))
			EffDate = IIf(IsDBNull(rsMain.Rows(0)("EffDate")), System.DBNull.Value, rsMain.Rows(0)("EffDate"))
			AmountRec = IIf(IsDBNull(rsMain.Rows(0)("AmountRec")), 0, rsMain.Rows(0)("AmountRec"))
			LastDtRec = IIf(IsDBNull(rsMain.Rows(0)("LastDtRec")), System.DBNull.Value, rsMain.Rows(0)("LastDtRec"))
			ReverseAmount = IIf(IsDBNull(rsMain.Rows(0)("ReverseAmount")), 0, rsMain.Rows(0)("ReverseAmount"))
			ReverseDate = IIf(IsDBNull(rsMain.Rows(0)("ReverseDate")), System.DBNull.Value, rsMain.Rows(0)("ReverseDate"))
			WaiveAmount = IIf(IsDBNull(rsMain.Rows(0)("WaiveAmount")), 0, rsMain.Rows(0)("WaiveAmount"))
			WaiveDate = IIf(IsDBNull(rsMain.Rows(0)("WaiveDate")), System.DBNull.Value, rsMain.Rows(0)("WaiveDate"))
			NetAmount = IIf(IsDBNull(rsMain.Rows(0)("NetAmount")), 0, rsMain.Rows(0)("NetAmount"))
            ' A NULL Particular becomes an empty string, which FillRs turns back into NULL, so a
            ' NULL survives a load-and-save.
            Particular = IIf(IsDBNull(rsMain.Rows(0)("Particular")), "", rsMain.Rows(0)("Particular"))
			Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
			NormalDate = IIf(IsDBNull(rsMain.Rows(0)("NormalDate")), System.DBNull.Value, rsMain.Rows(0)("NormalDate"))
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", g_modName)
		End Try
	End Sub
	Private Sub FillRs()
		Try
			' Always writes row 0, where an insert puts its new row.
			dr = rsMain.Rows(0)
			' Unlike the other numeric columns, a zero Auto is written as 0, not NULL.
			dr("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)
			' Zero in a numeric field and an empty Particular are written as NULL. NULLs read as 0
			' therefore go back as NULL, but a stored real 0 is also saved as NULL.
			dr("AcNo") = IIf(Acno = 0, System.DBNull.Value, Acno)
			dr("ApplyDate") = ApplyDate
			dr("IntNature") = IIf(IntNature = 0, System.DBNull.Value, IntNature)
			dr("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
			dr("EffDate") = EffDate
			dr("AmountRec") = IIf(AmountRec = 0, System.DBNull.Value, AmountRec)
			dr("LastDtRec") = LastDtRec
			dr("ReverseAmount") = IIf(ReverseAmount = 0, System.DBNull.Value, ReverseAmount)
			dr("ReverseDate") = ReverseDate
			dr("WaiveAmount") = IIf(WaiveAmount = 0, System.DBNull.Value, WaiveAmount)
			dr("WaiveDate") = WaiveDate
			dr("NetAmount") = IIf(NetAmount = 0, System.DBNull.Value, NetAmount)
            dr("Particular") = IIf(Particular = "", System.DBNull.Value, Particular)
			dr("Status") = IIf(Status = 0, System.DBNull.Value, Status)
			dr("NormalDate") = NormalDate
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", g_modName)
		End Try
	End Sub
    Public Function GetRecord(ByRef PrimKey As Short) As Boolean
        Dim g_dbu As dNPAIntMaster
        Try
            g_dbu = New dNPAIntMaster
            rsMain = g_dbu.GetRecord(PrimKey, Nothing)
            ' Under Option Strict Off the row count acts as a Boolean: 0 is False. With no rows
            ' the function returns False, the properties keep their earlier values, and rsMain is
            ' left as the empty table.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            g_dbu = Nothing
        End Try
    End Function
    Public Function getRecordTop(ByRef Acno As Double) As Boolean
        Dim g_dbu As dNPAIntMaster
        Dim l_sSql As String
        Try
            g_dbu = New dNPAIntMaster
            ' Oracle has no TOP, so it limits to the first row with ROWNUM on an ordered subquery;
            ' both branches return the row with the earliest intapplydate for the account among
            ' rows with status below 5 and npastatus of 1 or less.
            If g_dbu.DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                l_sSql = "select * from (select " & dbHelper.GetFieldNames("interestmaster") & " from interestmaster where acno =" & Acno & " and status < 5 and npastatus <=1 order by intapplydate) where rownum < 2 "
            Else
                l_sSql = "select top 1 " & dbHelper.GetFieldNames("interestmaster") & " from interestmaster where acno =" & Acno & " and status < 5 and npastatus <=1 order by intapplydate "
            End If
            rsMain = g_dbu.GetRecord(1, l_sSql)
            If rsMain.Rows.Count Then
                ' FillProperties reads fixed column names such as "Auto" and "NetAmount", so the
                ' field list from interestmaster must include them or it throws.
                FillProperties()
                getRecordTop = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordTop", g_modName)
        Finally
            g_dbu = Nothing
        End Try
    End Function


    Public Function getNextAuto() As Integer
        Dim rsTemp As DataTable
        Dim l_sSql As String
        Dim g_dbu As dNPAIntMaster
        Try
            l_sSql = "select max(auto) as Maxno from npaintmaster "
            g_dbu = New dNPAIntMaster
            rsTemp = g_dbu.GetRecord(1, l_sSql)
            If rsTemp.Rows.Count Then
                ' Next number is the highest stored auto plus one: a highest value of 41 gives 42.
                ' On an empty table MAX is NULL, counted as 0, so the result is 1.
                getNextAuto = IIf(IsDBNull(rsTemp.Rows(0)("maxno")), 0, rsTemp.Rows(0)("maxno")) + 1
                Exit Function
            Else
                getNextAuto = 0
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getNextAuto", g_modName)
        Finally
            rsTemp = Nothing
            g_dbu = Nothing
        End Try
    End Function
    Public Function getInterestPendingSince(ByRef Acno As Double) As Object
        Dim g_dbu As dNPAIntMaster
        Dim rsTemp As DataTable
        Dim l_sSql As String
        Try
            g_dbu = New dNPAIntMaster
            rsTemp = New DataTable
            ' A row counts when amount minus received, reversed and waived is above zero. For
            ' example, 500 - (200 + 0 + 100) = 200 counts. A NULL in any of those columns
            ' counts as zero.
            l_sSql = "select min(effdate) as intunpaind from npaintmaster where amount -(coalesce(amountrec,0) + coalesce(reverseamount,0) + coalesce(waiveamount,0)) >0 and acno =" & Acno
            rsTemp = g_dbu.GetRecord(1, l_sSql)
            If rsTemp.Rows.Count Then
                ' MIN over no matching rows still returns one row holding NULL, so a caller gets
                ' DBNull.Value both when nothing is unpaid and in the Else branch. The result must
                ' be checked with IsDBNull before use as a date.
                getInterestPendingSince = rsTemp.Rows(0)("intunpaind")
                Exit Function
            Else
                getInterestPendingSince = System.DBNull.Value
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getInterestPendingSince", g_modName)
        Finally
            rsTemp = Nothing
            g_dbu = Nothing
        End Try
    End Function
	Public Function getNpaIntPending(ByRef Acno As Double) As Decimal
		Dim g_dbu As dNPAIntMaster
		Dim rsTemp As DataTable
		Dim l_sSql As String
		Try
			g_dbu = New dNPAIntMaster
			rsTemp = New DataTable
            ' Adds up netamount only for rows with status 1 on the account. For example, rows of
            ' 150 and 250 give 400. With no such rows SUM is NULL, and the next line returns 0.
            l_sSql = "select sum(netamount) as intunpaid from npaintmaster where status  =1 and acno =" & Acno
			rsTemp = g_dbu.GetRecord(1, l_sSql)
			If rsTemp.Rows.Count Then
				getNpaIntPending = IIf(IsDBNull(rsTemp.Rows(0)("intunpaid")), 0, rsTemp.Rows(0)("intunpaid"))
				Exit Function
			Else
				getNpaIntPending = 0
				Exit Function
			End If
		Catch ex As Exception
			Throw LANVOVEXError(ex, "getNpaIntPending", g_modName)
		Finally
			rsTemp = Nothing
			g_dbu = Nothing
		End Try
	End Function
	''' <summary>
	''' In insert mode, or when nothing has been loaded yet, a new row is built. Otherwise the
	''' fields are written over row 0 of the table from the last load, which must match the record
	''' meant for the update.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
		'-----------------------------------------
		'this function takes the modification mode
		'and accordingly inserts or updates a record
		'in the database
		'-----------------------------------------
		Dim g_dbu As dNPAIntMaster
		Try
			g_dbu = New dNPAIntMaster
			'if the recordset is nothing then get it
			If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
				' The table loaded here supplies the columns for the new row. The properties are
				' left as set by the caller.
				rsMain = g_dbu.GetRecord(Auto_Renamed, Nothing)
				' NewRow gives a row with the table's columns that stays detached until InsertAt
				' below adds it with RowState Added. Any rows loaded for the key stay after it
				' with their own state.
				dr = rsMain.NewRow
				rsMain.Rows.InsertAt(dr, 0)
			End If
			' Runs after the row is in place so that row 0 is the new row on insert, or the loaded
			' row on update.
			FillRs()
			'---------------------------------------
			'now we are ready to update the recordset
			'and ask it to update the database
			'---------------------------------------
			InsertUpdateRecord = g_dbu.InsertUpdateRecord(rsMain)
			If InsertUpdateRecord Then
				'---------------------------------------
				'if the insert or update was successful
				'then according to the update mode do
				'what is required
				'---------------------------------------
			End If

		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		Finally
			g_dbu = Nothing
		End Try
	End Function
	Public Function NPAIntReceiveOnMaster(ByRef Acno As Double) As DataTable
		Dim g_dbu As dNPAIntMaster
		Try
			g_dbu = New dNPAIntMaster
            ' Passes the account number through and returns the data layer's table as given,
            ' without changing rsMain or the properties.
            NPAIntReceiveOnMaster = g_dbu.GetNPAIntReceiveOnMaster(Acno)
            Exit Function
		Catch ex As Exception
			Throw LANVOVEXError(ex, "NPAIntReceiveOnMaster", g_modName)
		Finally
			g_dbu = Nothing
		End Try
	End Function

End Class
