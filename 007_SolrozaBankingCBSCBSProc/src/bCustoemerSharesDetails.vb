' Business layer for a customer's share holdings held against a limit account, keyed by account
' number, limit number and script code. GetRecord loads a row through dCustomerSharesDetails into
' the shared rsMain table and copies it into the properties. InsertUpdateRecord copies the
' properties back into that table and passes it to the same data class, so an update needs the
' record loaded first. IsValidShareMain checks the account and limit before looking up the share
' record, and reports failures through ErrorStr. Two drawing power routines group the data class's
' share list and either build a delimited report string or write totals into the limit records.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCustoemerSharesDetails
	Inherits BusinessCommon

	''' <summary>
	''' Module name passed to LANVOVEXError so a wrapped exception shows where it was raised.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustoemerSharesDetails"

	''' <summary>
	''' Raised by UpdateDPToPartyAc once for each limit record it rewrites, with the account, party
	''' name, limit number, drawing power and stock value in the text.
	''' </summary>
	Public Event NotifyEventMsg(ByVal strMsg As String)

#Region "Variable decalarations for Properties"
	Private mvarBranchCode As Integer
	Private mvarAcno As Double
	Private mvarLimitNo As Short
	Private mvarScriptCode As String
	Private mvarTotalShares As Integer
	Private mvarEntryDate As DateTime
	Private mvarEntryNode As Integer
	Private mvarOperator As Integer
	Private mvarSupervisor As Integer
	Private mvarAuthorised As Short
	Private mvarAuthoristionNode As Integer
	Private mvarStatus As Short
#End Region ''Declarations of Variables for Properties

#Region "Declarations of objects of BO Classes Which Supports Collection of Objects"
#End Region '' Declarations of objects of BO Classes Which Supports Collection of Objects;

	'Extra Declarations These declarations are done by developer as per
	'requirement
	Public ScriptName As String
	Public AcName As String
	''' <summary>
	''' Set by IsValidShareMain to the message of the check that failed, ended with "|".
	''' </summary>
	Public ErrorStr As String
#Region "VariableDeclarations for Constants in Msgfile"
	''' <summary>
	''' Working table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; GetRecord
	''' replaces it with each load, and only its first row is ever read or written.
	''' </summary>
	Private rsMain As New DataTable

#End Region ''Declarations of Class Specific Constants


#Region "Declarations of Standard Methods Insert,Update,GetRecord(),FillRs,FillProperties"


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


	Public Property LimitNo() As Short
		Get
			LimitNo = mvarLimitNo
		End Get
		Set(ByVal Value As Short)
			mvarLimitNo = Value
		End Set
	End Property


	Public Property ScriptCode() As String
		Get
			ScriptCode = mvarScriptCode
		End Get
		Set(ByVal Value As String)
			mvarScriptCode = Value
		End Set
	End Property


	Public Property TotalShares() As Integer
		Get
			TotalShares = mvarTotalShares
		End Get
		Set(ByVal Value As Integer)
			mvarTotalShares = Value
		End Set
	End Property


	''' <summary>
	''' Exposed as Object but stored in a DateTime, so assigning Nothing leaves DateTime.MinValue,
	''' which FillRs then writes as DBNull.
	''' </summary>
	Public Property EntryDate() As Object
		Get
			EntryDate = mvarEntryDate
		End Get
		Set(ByVal Value As Object)
			mvarEntryDate = Value
		End Set
	End Property


	Public Property EntryNode() As Integer
		Get
			EntryNode = mvarEntryNode
		End Get
		Set(ByVal Value As Integer)
			mvarEntryNode = Value
		End Set
	End Property


	''' <summary>
	''' Backed by the "Operator" column in FillProperties and FillRs.
	''' </summary>
	Public Property Operator_Renamed() As Integer
		Get
			Operator_Renamed = mvarOperator
		End Get
		Set(ByVal Value As Integer)
			mvarOperator = Value
		End Set
	End Property


	Public Property Supervisor() As Integer
		Get
			Supervisor = mvarSupervisor
		End Get
		Set(ByVal Value As Integer)
			mvarSupervisor = Value
		End Set
	End Property


	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarAuthorised = Value
		End Set
	End Property


	Public Property AuthoristionNode() As Integer
		Get
			AuthoristionNode = mvarAuthoristionNode
		End Get
		Set(ByVal Value As Integer)
			mvarAuthoristionNode = Value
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


	''' <summary>
	''' Copies the first row of rsMain into the properties, so rsMain must hold at least one row.
	''' Each DBNull column becomes 0, "" or Nothing, which makes the zero values FillRs writes as
	''' DBNull read back unchanged.
	''' </summary>
	Private Sub FillProperties()
		Try

			With rsMain
				BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
				Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
				LimitNo = IIf(IsDBNull(.Rows(0).Item("LimitNo")), 0, .Rows(0).Item("LimitNo"))
				ScriptCode = IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode"))
				TotalShares = IIf(IsDBNull(.Rows(0).Item("TotalShares")), 0, .Rows(0).Item("TotalShares"))
				EntryDate = IIf(IsDBNull(.Rows(0).Item("EntryDate")), Nothing, .Rows(0).Item("EntryDate"))
				EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
				Operator_Renamed = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
				Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
				Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                AuthoristionNode = IIf(IsDBNull(.Rows(0).Item("AuthoristionNode")), 0, .Rows(0).Item("AuthoristionNode"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into the first row of rsMain, turning 0, ""
    ''' and an unset date into DBNull. Authorised and Status are written as they stand, so a 0 there
    ''' is stored as 0, not DBNull.
    ''' </summary>
    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("LimitNo") = IIf(LimitNo = 0, DBNull.Value, LimitNo)
                .Rows(0).Item("ScriptCode") = IIf(ScriptCode = "", DBNull.Value, ScriptCode)
                .Rows(0).Item("TotalShares") = IIf(TotalShares = 0, DBNull.Value, TotalShares)
                ' An EntryDate never set, or set to Nothing, holds DateTime.MinValue, and this
                ' check stores it as DBNull.
                .Rows(0).Item("EntryDate") = IIf(IsNothing(EntryDate) OrElse mvarEntryDate = DateTime.MinValue, DBNull.Value, EntryDate)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("AuthoristionNode") = IIf(AuthoristionNode = 0, DBNull.Value, AuthoristionNode)
                .Rows(0).Item("Status") = Status

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Replaces rsMain with the data class result for the account, limit and script code. Returns
    ''' True and fills the properties only when at least one row comes back; otherwise it returns
    ''' the default False and leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal dblAcNo As Double, ByVal intLimitNo As Short, ByVal strScriptCd As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objMain As dCustomerSharesDetails
        objMain = New dCustomerSharesDetails

        Try
            objMain = New dCustomerSharesDetails
            rsMain = objMain.GetRecord(dblAcNo, intLimitNo, strScriptCd, "")

            ' The row count is converted to Boolean, so any nonzero count counts as found.
            If rsMain.Rows.Count Then

                FillProperties()
                GetRecord = True
                Exit Function

            End If

            objMain = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try

    End Function

	''' <summary>
	''' Saves the current properties through dCustomerSharesDetails and returns the data class's
	''' success flag. For an update, rsMain must already hold the record from an earlier GetRecord,
	''' because only a Nothing table is reloaded here.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

		Dim objMain As dCustomerSharesDetails
		Dim succeeded As Boolean

		Try
			Dim dtmCurrentDate As DateTime

			objMain = New dCustomerSharesDetails

			''Note Developer:If rs is not instantiated with record then Call getRecord to get the record structure
			''In structure
			''Fill a row of value data structure with property values

			If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				' The reload gives rsMain the table's column structure even when no matching
				' record exists.
				rsMain = New DataTable
				GetRecord(Acno, LimitNo, "")
			End If

			If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
				' On insert the entry date is always the branch's working date from
				' FetchWorkingDate, not any value the caller set.
				dtmCurrentDate = FetchWorkingDate(BranchCode)
				EntryDate = dtmCurrentDate
				''Add a row if this is a Insert case
				rsMain.Rows.Add(rsMain.NewRow())
			End If

			' FillRs writes row 0. When no record existed for the account and limit, the row added
			' just above is that first row.
			FillRs()

			''Call object data class
			succeeded = objMain.InsertUpdateRecord(rsMain)

			objMain = Nothing
			If succeeded Then
			End If

			Return (succeeded)

		Catch ex As Exception

			Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)

		End Try

	End Function

    ''' <summary>
    ''' Returns the CompanyName of the bShareScriptMaster record for the script code, or
    ''' vbNullString when no record is found.
    ''' </summary>
    Public Function getScriptName(ByVal strScriptCode As String) As String

        Dim objBusinessScriptCode As New bShareScriptMaster
        Try

            objBusinessScriptCode = New bShareScriptMaster

            getScriptName = vbNullString

            If objBusinessScriptCode.GetRecordByScriptCode(strScriptCode, Nothing) Then
                getScriptName = objBusinessScriptCode.CompanyName
            End If

            objBusinessScriptCode = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "getScriptName", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, setting ErrorStr and returning
    ''' False: account found, account valid, limit found, limit Authorised equal to 0, limit Status
    ''' not 9. When all pass it tries to load the share record. blnRcdFound is only ever set to
    ''' True, so the caller must clear it beforehand.
    ''' </summary>
    Public Function IsValidShareMain(ByRef blnRcdFound As Boolean, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim ObjBusineLimitAC As New bLimitAccount
        Dim ObjAccount As New bAccounts

        Try
            IsValidShareMain = True

            ObjBusineLimitAC = New bLimitAccount
            ObjAccount = New bAccounts
            If ObjAccount.GetRecord(Acno, Nothing, 0, 0.0F, True, True) Then
                ' AcName is filled as soon as the account is found, even if a later check fails.
                AcName = ObjAccount.Name
                If Not ObjAccount.IsValidAccount Then
                    ErrorStr = ObjAccount.ErrorStr & "|"
                    Return False
                End If
                If Not ObjBusineLimitAC.GetRecord(Acno, LimitNo) Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0113") & "|"
                    Return False
                End If
                If ObjBusineLimitAC.Authorised <> 0 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0114") & "|"
                    Return False
                End If
                If ObjBusineLimitAC.Status = 9 Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0115") & "|"
                    Return False
                End If
                ' A missing share record is not a failure; the method still returns True with
                ' blnRcdFound left unchanged.
                If GetRecord(Acno, LimitNo, ScriptCode, dt) Then
                    blnRcdFound = True
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CustomerResource, "CustMsg0116") & "|"
                Return False
            End If

            ObjBusineLimitAC = Nothing
            ObjAccount = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidShareMain", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Builds one "Acno^Name^StockValue^DrawingPower^ClearBalance^Excess|" segment per account from
    ''' the data class's share rows. Rows for one account must be consecutive, because a segment is
    ''' closed whenever Acno changes. Returns Nothing when there are no rows.
    ''' </summary>
    Public Function GetAcListForDPCalculation(ByVal lgBranchId As Integer) As String
        Dim objData As dCustomerSharesDetails
        objData = New dCustomerSharesDetails
        Dim dtMain As New DataTable
        Dim drMain As DataRow
        Dim StrPartyName As String = ""
        Dim StrMsg As String
        Dim dblPreAc As Double
        Dim decPreClr, decExcess, decTotalDP, decStockValue As Decimal
        Try
            objData = New dCustomerSharesDetails
            dtMain = objData.GetAcListForDPCalculation(lgBranchId)
            If dtMain.Rows.Count Then
                StrMsg = ""
                For Each drMain In dtMain.Rows
                    'conditio to add amt for the diff. account's ends and start
                    If dblPreAc <> drMain("Acno") And dblPreAc > 0 Then
                        'finding excess amt from cure bal & total DP for ac
                        If decPreClr < 0 Then
                            ' Excess is the part of a debit balance that the total drawing power
                            ' does not cover. Example: ClearBalance -800 with total DP 600 gives
                            ' excess 200; with -500 the excess stays 0.
                            If Math.Abs(decPreClr) > decTotalDP Then
                                decExcess = Math.Abs(decPreClr) - decTotalDP
                            End If
                        End If
                        StrMsg = StrMsg & dblPreAc & "^" & StrPartyName & "^" & decStockValue & "^" & decTotalDP & "^" & decPreClr & "^" & decExcess & "|"
                        decExcess = 0
                        decTotalDP = 0
                        decStockValue = 0
                    End If
                    ' A row's drawing power is CurrValue less Margin percent, capped at Amount.
                    ' Example: CurrValue 1000 and Margin 40 give 600, so Amount 500 yields 500 and
                    ' Amount 700 yields 600.
                    If drMain("CurrValue") - (drMain("CurrValue") * drMain("Margin") / 100) > drMain("Amount") Then
                        drMain("DrawingPower") = drMain("Amount")
                    Else
                        drMain("DrawingPower") = drMain("CurrValue") - (drMain("CurrValue") * drMain("Margin") / 100)
                    End If
                    drMain("DPExcess") = 0
                    ' Only the last row's ClearBalance is kept for an account, so every row of an
                    ' account is expected to carry the same balance.
                    decPreClr = drMain("ClearBalance")
                    dblPreAc = drMain("Acno")
                    StrPartyName = drMain("Name")
                    decTotalDP = decTotalDP + drMain("DrawingPower")
                    decStockValue = decStockValue + drMain("CurrValue")
                Next
                ' The loop closes a segment only when the next account starts, so the last account
                ' is finished here.
                If decPreClr < 0 Then
                    If Math.Abs(decPreClr) > decTotalDP Then
                        decExcess = Math.Abs(decPreClr) - decTotalDP
                    End If
                End If
                StrMsg = StrMsg & dblPreAc & "^" & StrPartyName & "^" & decStockValue & "^" & decTotalDP & "^" & decPreClr & "^" & decExcess & "|"
                GetAcListForDPCalculation = StrMsg
            End If
            objData = Nothing
            dtMain = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForDPCalculation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Same grouping as GetAcListForDPCalculation, but groups break on Acno or LimitNumber. For
    ''' each group it loads the limit record through dLimit, writes StockValue, DrawingPower and the
    ''' effective date, saves it and raises NotifyEventMsg. Returns True whenever no exception
    ''' occurs, even with no rows or no matching limit records.
    ''' </summary>
    Public Function UpdateDPToPartyAc(ByVal lgBranchId As Integer, ByVal vrDPEffDate As Date) As Boolean
        Dim objData As dCustomerSharesDetails
        Dim objLimit As dLimit
        objData = New dCustomerSharesDetails
        objLimit = New dLimit
        Dim dtMain As New DataTable
        Dim drMain As DataRow
        Dim dblPreAc As Double
        Dim intPreLimitNo As Short
        Dim StrPartyName As String = ""
        Dim decstockValue, decTotalDP As Decimal
        Dim dtLimtMaster As New DataTable
        Try
            objData = New dCustomerSharesDetails
            objLimit = New dLimit
            dtMain = objData.GetAcListForDPCalculation(lgBranchId)
            If dtMain.Rows.Count Then
                For Each drMain In dtMain.Rows
                    ' Both previous keys must be positive, so nothing is flushed before the first
                    ' row.
                    If (dblPreAc <> drMain("Acno") Or intPreLimitNo <> drMain("LimitNumber")) And dblPreAc > 0 And intPreLimitNo > 0 Then

                        dtLimtMaster = objLimit.GetRecord(dblPreAc, intPreLimitNo, Nothing)
                        If dtLimtMaster.Rows.Count Then
                            dtLimtMaster.Rows(0)("StockValue") = decstockValue
                            ' When the summed drawing power exceeds the summed stock value, the
                            ' limit's own Amount is stored as the drawing power instead.
                            If (decTotalDP > decstockValue) Then
                                decTotalDP = dtLimtMaster.Rows(0).Item("Amount")
                            End If
                            dtLimtMaster.Rows(0)("DrawingPower") = decTotalDP
                            dtLimtMaster.Rows(0)("DPEffectiveDate") = vrDPEffDate
                            ' The save result is not checked, so the notification below is raised
                            ' whether or not the save succeeded.
                            objLimit.InsertUpdateRecord(dtLimtMaster)
                            RaiseEvent NotifyEventMsg("A/c:" & CStr(dblPreAc) & "-" & StrPartyName & ",LimitNo:" & intPreLimitNo & " Updated with DP:" & decTotalDP & " And Its Stock Value:" & decstockValue)
                        End If
                        decTotalDP = 0
                        decstockValue = 0
                    End If

                    If drMain("CurrValue") - (drMain("CurrValue") * drMain("Margin") / 100) > drMain("Amount") Then
                        drMain("DrawingPower") = drMain("Amount")
                    Else
                        drMain("DrawingPower") = drMain("CurrValue") - (drMain("CurrValue") * drMain("Margin") / 100)
                    End If
                    dblPreAc = drMain("Acno")
                    intPreLimitNo = drMain("LimitNumber")
                    StrPartyName = drMain("Name")
                    decTotalDP = decTotalDP + drMain("DrawingPower")
                    decstockValue = decstockValue + drMain("CurrValue")
                Next

                ' Flushes the final account and limit group, which the loop never reaches because
                ' no later row follows it.
                dtLimtMaster = objLimit.GetRecord(dblPreAc, intPreLimitNo, Nothing)
                If dtLimtMaster.Rows.Count Then
                    dtLimtMaster.Rows(0)("StockValue") = decstockValue
                    If (decTotalDP > decstockValue) Then
                        decTotalDP = dtLimtMaster.Rows(0).Item("Amount")
                    End If
                    dtLimtMaster.Rows(0)("DrawingPower") = decTotalDP
                    dtLimtMaster.Rows(0)("DPEffectiveDate") = vrDPEffDate
                    objLimit.InsertUpdateRecord(dtLimtMaster)
                    RaiseEvent NotifyEventMsg("A/c:" & CStr(dblPreAc) & "-" & StrPartyName & ",LimitNo:" & intPreLimitNo & " Updated with DP:" & decTotalDP & " And Its Stock Value:" & decstockValue)
                End If
                decTotalDP = 0
                decstockValue = 0

            End If
            objData = Nothing
            objLimit = Nothing
            dtMain = Nothing
            dtLimtMaster = Nothing
            UpdateDPToPartyAc = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDPToPartyAc", g_modName)
        End Try
    End Function
#End Region
End Class
