' Keeps one branch's head-office account settings in the working table rsMain, and moves them
' between that table, the public properties and the CBSData.dBranchHOAccounts data object.
' GetRecord or GetRecordByBr_AcnoCode load row 0, and FillProperties copies it into the
' properties. InsertUpdateRecord writes the properties back through FillRs, saves the table and
' logs old and new values to change history. IsValid checks the HO account before a save, and the
' three inter-branch lookups pass straight through to the data object. Callers set the Corrected
' fields first, because change history and the working date read them.
Option Explicit On

Imports System.Data.SqlClient

Public Class bBranchHOAccounts
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch block, so each wrapped exception carries this module
    ''' name together with the method name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchHOAccounts"
	
	
	''' <summary>
	''' Backing fields for the properties below; FillProperties loads them from row 0 of rsMain, and
	''' FillRs writes them back to it.
	''' </summary>
	Private mvarBranchCode As Integer 'local copy
    Private mvarHOAccountNumber As Double 'local copy
    ''' <summary>
    ''' The account name and currency have no setter; only the two record-loading methods set them,
    ''' and both are derived from mvarHOAccountNumber, not from the other account numbers.
    ''' </summary>
    Private mvarAccountName As String 'local copy
    Private mvarAcCurrency As String 'local copy
    ''' <summary>
    ''' Set by IsValid to a message ending in "|"; each later failing check replaces the earlier
    ''' text rather than appending to it.
    ''' </summary>
    Public ErrorStr As String
	Private mvarEBankHOAcno As Double 'local copy
	Private mvarATMHOAcno As Double 'local copy
	
	Private mvarHOAcForInterBranch As Double 'local copy
	Private mvarBranchGLAcNo As Double 'local copy
	Private mvarBrHoAcNo As Double 'local copy


	''' <summary>
	''' One running number per update, drawn in RecordChanges, so every column change from the same
	''' save shares the same batch in change history.
	''' </summary>
	Dim iBatchID As Integer
	Private bDataChanged As Boolean
	''' <summary>
	''' Operator and node recorded in each change-history entry; the caller must set them before
	''' InsertUpdateRecord.
	''' </summary>
	Public CorrectedOpr As Integer
	Public CorrectedNode As Integer
	''' <summary>
	''' A value of 0 is replaced by 9999 in both the insert and update paths before it is used for
	''' change history or the working date.
	''' </summary>
	Public CorrectedBranchCode As Integer
	''' <summary>
	''' Working table whose row 0 is the current record; RecordChanges reads the stored values from
	''' it before FillRs overwrites them.
	''' </summary>
	Private rsMain As DataTable
	
	
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
		End Set
	End Property
	
	Public Property HOAccountNumber() As Double
		Get
			HOAccountNumber = mvarHOAccountNumber
		End Get
		Set(ByVal Value As Double)
			mvarHOAccountNumber = Value
		End Set
	End Property

	Public Property EBankHOAcno() As Double
		Get
			EBankHOAcno = mvarEBankHOAcno
		End Get
		Set(ByVal Value As Double)
			mvarEBankHOAcno = Value
		End Set
	End Property

	Public Property ATMHOAcno() As Double
		Get
			ATMHOAcno = mvarATMHOAcno
		End Get
		Set(ByVal Value As Double)
			mvarATMHOAcno = Value
		End Set
	End Property

	''' <summary>
	''' Read-only, because it is looked up from HOAccountNumber at load time rather than stored in
	''' the table.
	''' </summary>
	Public ReadOnly Property AccountName() As String
		Get
			AccountName = mvarAccountName
		End Get
	End Property

    Public ReadOnly Property AcCurrency() As String
		Get
			AcCurrency = mvarAcCurrency
		End Get
	End Property
	
	Public Property HOAcForInterBranch() As Double
		Get
			HOAcForInterBranch = mvarHOAcForInterBranch
		End Get
		Set(ByVal Value As Double)
			mvarHOAcForInterBranch = Value
		End Set
	End Property
	
	Public Property BranchGLAcNo() As Double
		Get
			BranchGLAcNo = mvarBranchGLAcNo
		End Get
		Set(ByVal Value As Double)
			mvarBranchGLAcNo = Value
		End Set
	End Property
	
	Public Property BrHoAcNo() As Double
		Get
			BrHoAcNo = mvarBrHoAcNo
		End Get
		Set(ByVal Value As Double)
			mvarBrHoAcNo = Value
		End Set
	End Property
	
	''' <summary>
	''' Requires rsMain to have at least one row. Each DBNull column becomes 0, so a missing ATM
	''' account, for example, reads back as ATMHOAcno = 0.
	''' </summary>
	Private Sub FillProperties()
		
		Try
			'UPGRADE_NOTE: With was upgraded to a temporary variable. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="BA08FE0D-067B-4019-907A-61D142796FF7"'
			With rsMain
				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				BranchCode = IIf(IsDBNull( .Rows(0)("BranchCode")), 0,  .Rows(0)("BranchCode"))
				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				HOAccountNumber = IIf(IsDBNull( .Rows(0)("HOAccountNumber")), 0,  .Rows(0)("HOAccountNumber"))
				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				EBankHOAcno = IIf(IsDBNull( .Rows(0)("EBankHOAcno")), 0,  .Rows(0)("EBankHOAcno"))
				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				ATMHOAcno = IIf(IsDBNull( .Rows(0)("ATMHOAcno")), 0,  .Rows(0)("ATMHOAcno"))

				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				HOAcForInterBranch = IIf(IsDBNull( .Rows(0)("HOAcForInterBranch")), 0,  .Rows(0)("HOAcForInterBranch"))
				
				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				BranchGLAcNo = IIf(IsDBNull( .Rows(0)("BranchGLAcNo")), 0,  .Rows(0)("BranchGLAcNo"))
				
				
				'UPGRADE_WARNING: Use of Null/IsNull() detected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
				BrHoAcNo = IIf(IsDBNull( .Rows(0)("BrHoAcNo")), 0,  .Rows(0)("BrHoAcNo"))
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' The reverse of FillProperties. For the account columns, a property of 0 is stored as DBNull,
	''' so the round trip through FillProperties gives 0 again.
	''' </summary>
	Private Sub FillRs()
		
		Try
			'UPGRADE_NOTE: With was upgraded to a temporary variable. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="BA08FE0D-067B-4019-907A-61D142796FF7"'
			With rsMain
				 .Rows(0)("BranchCode") = BranchCode
				 .Rows(0)("HOAccountNumber") = IIf(HOAccountNumber = 0, DBNull.Value, HOAccountNumber)
				 .Rows(0)("EBankHOAcno") = IIf(EBankHOAcno = 0, DBNull.Value, EBankHOAcno)
				 .Rows(0)("ATMHOAcno") = IIf(ATMHOAcno = 0, DBNull.Value, ATMHOAcno)

				 .Rows(0)("HOAcForInterBranch") = IIf(HOAcForInterBranch = 0, DBNull.Value, HOAcForInterBranch)
				 .Rows(0)("BranchGLAcNo") = IIf(BranchGLAcNo = 0, DBNull.Value, BranchGLAcNo)
				 ' Unlike the other account columns, BrHoAcNo is written as is, so 0 is stored as
				 ' 0 rather than DBNull (BranchCode likewise).
				 .Rows(0)("BrHoAcNo") = BrHoAcNo
			End With
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
	End Sub
	
	''' <summary>
	''' Returns True and fills the properties when the data object returns a row. Otherwise it
	''' returns the default False and leaves the properties unchanged, but rsMain is still replaced
	''' by the empty result.
	''' </summary>
	Public Function GetRecord(ByVal pBranchCode As Short) As Boolean
		
		Try
			
			Dim objData As New CBSData.dBranchHOAccounts
			rsMain = objData.GetRecord(pBranchCode, "")
			
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				' Name and currency come from the HO account number just loaded, so they stay in
				' step with the record only until HOAccountNumber is set again.
				mvarAccountName = gAccountName(mvarHOAccountNumber)
				mvarAcCurrency = gAcCurrency(mvarHOAccountNumber)

				GetRecord = True
				Exit Function
			End If
			objData = Nothing
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecord", gModuleName)
		End Try
	End Function


    ''' <summary>
    ''' Saves the properties through the data object and returns that object's result. Insert starts
    ''' from a freshly loaded table plus a new row. Update reuses the table loaded earlier, so a
    ''' GetRecord call must come first to give row 0 its old values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try

            Dim objData As New CBSData.dBranchHOAccounts
            Dim NewRow As DataRow

            ' Or evaluates both comparisons. The table is reloaded through GetRecord(0) so that
            ' rsMain takes the data object's column layout before a row is added.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            ' The new row becomes row 0 only if the reload returned no rows, since FillRs and the
            ' history step always address Rows(0).
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                'add a row 
                NewRow = rsMain.NewRow
                rsMain.Rows.Add(NewRow)

            End If

            ' Must run before FillRs, because it compares the stored values still in row 0 against
            ' the properties; after FillRs both sides would match and nothing would be logged.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                RecordChanges()
            End If

            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' Reloads the properties from the saved row, so any value the data object wrote into
            ' it during the save becomes visible through the properties.
            FillProperties()

            'Add the changes to ChangeHistory
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If Me.CorrectedBranchCode = 0 Then
                    Me.CorrectedBranchCode = 9999
                End If

                ' The Auto column is read after the save. Appending "" turns a DBNull into an
                ' empty string, which Val converts to 0 instead of raising an error.
                ADDChangeHistory(Me.CorrectedBranchCode, "BranchHOAccounts", "BranchCode", BranchCode, "New Branch HOAccountNumber " & BranchCode & "-" & HOAccountNumber, HOAccountNumber, 0, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, BranchCode, Val(rsMain.Rows(0)("Auto") & ""), Nothing, Nothing, 0)
            End If


            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
	
	''' <summary>
	''' Returns False with ErrorStr set when the HO account is 0, has a blank name, or fails
	''' IsValidAcCode. A zero account number exits at once so that no lookups run on it.
	''' </summary>
	Public Function IsValid() As Boolean
		
		Try

			IsValid = True
			
			If mvarHOAccountNumber = 0 Then
				IsValid = False
	            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0111") & "|"
	            Exit Function
	        End If

	        'If AccountName is null show message
	        If Trim(gAccountName(mvarHOAccountNumber)) = "" Then
	            IsValid = False
	            ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0112") & "|"
	            'get ErrorStr for an invalid account
	        End If

			' Runs even when the name check has already failed. For an account with no name that
			' is also not open, ErrorStr ends up holding only the Msg0113 text plus "|".
			If IsValidAcCode(mvarHOAccountNumber) <> 1 Then
				IsValid = False
				ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg0113") & "|"
				'There are no open accounts for the specified Account Mode
			End If
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValid", gModuleName)
		End Try
    End Function
	
	''' <summary>
	''' Returns the data object's table directly; unlike GetRecord, it does not touch rsMain or the
	''' properties.
	''' </summary>
	Public Function GetList(ByVal pBranchCode As Integer) As DataTable
		
		Try
			
			Dim objData As New CBSData.dBranchHOAccounts
			
			GetList = objData.GetList(pBranchCode)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetList", gModuleName)
		End Try
	End Function


	''' <summary>
	''' Same load pattern as GetRecord, but the record is selected by both branch and account
	''' number. On no match it returns False and leaves rsMain holding the empty result.
	''' </summary>
	Public Function GetRecordByBr_AcnoCode(ByVal pBranchCode As Short, ByVal pAcno As Double) As Boolean

		Try

			'Get recordset from data object
			Dim objData As New CBSData.dBranchHOAccounts

			rsMain = objData.GetRecordByBr_Acno(pBranchCode, pAcno)
			If rsMain.Rows.Count <> 0 Then
				FillProperties()
				mvarAccountName = gAccountName(mvarHOAccountNumber)
	            mvarAcCurrency = gAcCurrency(mvarHOAccountNumber)

	            GetRecordByBr_AcnoCode = True
	            Exit Function
	        End If
	        objData = Nothing

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByBr_AcnoCode", gModuleName)
		End Try

    End Function

    'Returns the Branch HO account for inter branch transactions from the dBranchHOAccounts file
    Public Function GetBranchHOAccountsForInterBranch(ByVal pTrnInd As Short, ByVal pTrnHostBranch As Integer, ByVal pAcHostBranch As Integer, ByVal pCurrencyCode As String, ByRef pOutTrnHostBrHOAc As Double, ByRef pOutAcHostBrHOAc As Double, ByRef pOutTrnBrHOAcno As Double, ByRef pOutAcBrHOAcno As Double, ByRef pOutHOBrCode As Integer) As Boolean

        Try

            ' The data object fills the five ByRef outputs, and this wrapper returns its Boolean
            ' unchanged; the caller reads the account numbers and HO branch code from those
            ' variables.
            Dim objData As New CBSData.dBranchHOAccounts

            'Gets the Branch HO account for automatic transfers from the dBranchHOAccounts
            GetBranchHOAccountsForInterBranch = objData.GetBranchHOAccountsForInterBranch(pTrnInd, pTrnHostBranch, pAcHostBranch, pCurrencyCode, pOutTrnHostBrHOAc, pOutAcHostBrHOAc, pOutTrnBrHOAcno, pOutAcBrHOAcno, pOutHOBrCode)
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchHOAccountsForInterBranch", gModuleName)
        End Try

    End Function

    'Returns the Branch HO account for inter branch mob& eBank transactions from the dBranchHOAccounts file
    Public Function GetBranchHOAccountsForEBankInterBranch(ByVal pTrnHostBranch As Long, ByVal pAcHostBranch As Long, ByVal pCurrencyCode As String, ByRef pOutTrnHostBrHOAc As Double, ByRef pOutAcHostBrHOAc As Double) As Boolean
        ' Created outside the Try, so the Catch block only wraps errors raised by the lookup
        ' itself; the two outputs are filled by reference as in the general inter-branch lookup.
        Dim objData As New CBSData.dBranchHOAccounts

        Try

            'Gets the Branch HO account for automatic transfers from the dBranchHOAccounts
            GetBranchHOAccountsForEBankInterBranch = objData.GetBranchHOAccountsForEBankInterBranch(pTrnHostBranch, pAcHostBranch, pCurrencyCode, pOutTrnHostBrHOAc, pOutAcHostBrHOAc)
            objData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchHOAccountsForEBankInterBranch", gModuleName)
        End Try

    End Function

	
	''' <summary>
	''' Same shape as the eBank lookup, but it calls the data object's ATM variant; the result and
	''' both outputs come from that call.
	''' </summary>
	Public Function GetBranchHOAccountsForATMInterBranch(ByVal pTrnHostBranch As Long, ByVal pAcHostBranch As Long, ByVal pCurrencyCode As String, ByRef pOutTrnHostBrHOAc As Double, ByRef pOutAcHostBrHOAc As Double) As Boolean
		Dim objData As New CBSData.dBranchHOAccounts
		
		Try
			
			'Gets the Branch HO account for automatic transfers from the dBranchHOAccounts
			GetBranchHOAccountsForATMInterBranch = objData.GetBranchHOAccountsForATMInterBranch(pTrnHostBranch, pAcHostBranch, pCurrencyCode, pOutTrnHostBrHOAc, pOutAcHostBrHOAc)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetBranchHOAccountsForATMInterBranch", gModuleName)
		End Try
	End Function
	
	''' <summary>
	''' Compares each of the seven stored columns in row 0 with its property and adds one change
	''' entry per difference. For example, stored EBankHOAcno 1001 against property 1002 gives an
	''' entry with old 1001 and new 1002, keyed by the new BranchCode and HOAccountNumber.
	''' </summary>
	Private Sub RecordChanges()
		
		Dim objChange As bChangeHistory
		Dim rsChanged As DataTable
		Dim WorkingDate As Object
		
		Try
			
			If Me.CorrectedBranchCode = 0 Then
				Me.CorrectedBranchCode = 9999
			End If
			
			' Fetched once for all entries, using the corrected branch (9999 when none was set),
			' so every change in the batch carries the same working date.
			WorkingDate = FetchWorkingDate(Me.CorrectedBranchCode)
			' A batch number is drawn on every update call, even when no column turns out to
			' differ.
			iBatchID = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
			rsChanged = rsMain
			
			objChange = New bChangeHistory
			' An empty Then branch means "unchanged". Only the Else branch marks the data as
			' changed and logs the entry.
			If GetIntegerValue(rsMain.Rows(0)("BranchCode")) = BranchCode Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "BranchCode", GetIntegerValue( rsMain.Rows(0)("BranchCode")), "Old BranchCode : " & GetIntegerValue ( rsMain.Rows(0)("BranchCode")), BranchCode, "New BranchCode: " & BranchCode, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If
			
			If GetDoubleValue(rsMain.Rows(0)("HOAccountNumber")) = HOAccountNumber Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "HOAccountNumber", GetDoubleValue( rsMain.Rows(0)("HOAccountNumber")), "Old HOAccountNumber : " & GetDoubleValue ( rsMain.Rows(0)("HOAccountNumber")), HOAccountNumber, "New HOAccountNumber: " & HOAccountNumber, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If
			
			If GetDoubleValue(rsMain.Rows(0)("EBankHOAcno")) = EBankHOAcno Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "EBankHOAcno", GetDoubleValue( rsMain.Rows(0)("EBankHOAcno")), "Old EBankHOAcno : " & GetDoubleValue ( rsMain.Rows(0)("EBankHOAcno")), EBankHOAcno, "New EBankHOAcno: " & EBankHOAcno, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If

			If GetDoubleValue(rsMain.Rows(0)("ATMHOAcno")) = ATMHOAcno Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "ATMHOAcno", GetDoubleValue( rsMain.Rows(0)("ATMHOAcno")), "Old ATMHOAcno : " & GetDoubleValue ( rsMain.Rows(0)("ATMHOAcno")), ATMHOAcno, "New ATMHOAcno: " & ATMHOAcno, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If

			
			If GetDoubleValue(rsMain.Rows(0)("HOAcForInterBranch")) = HOAcForInterBranch Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "HOAcForInterBranch", GetDoubleValue( rsMain.Rows(0)("HOAcForInterBranch")), "Old HOAcForInterBranch : " & GetDoubleValue ( rsMain.Rows(0)("HOAcForInterBranch")), HOAcForInterBranch, "New HOAcForInterBranch: " & HOAcForInterBranch, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If
			
			If GetDoubleValue(rsMain.Rows(0)("BranchGLAcNo")) = BranchGLAcNo Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "BranchGLAcNo", GetDoubleValue( rsMain.Rows(0)("BranchGLAcNo")), "Old BranchGLAcNo : " & GetDoubleValue ( rsMain.Rows(0)("BranchGLAcNo")), BranchGLAcNo, "New BranchGLAcNo: " & BranchGLAcNo, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If
			
			
			If GetDoubleValue(rsMain.Rows(0)("BrHoAcNo")) = BrHoAcNo Then
			Else
				bDataChanged = True
				objChange.AddChanges(CorrectedBranchCode, iBatchID, "BranchHOAccounts", "BrHoAcNo", GetDoubleValue( rsMain.Rows(0)("BrHoAcNo")), "Old BrHoAcNo : " & GetDoubleValue ( rsMain.Rows(0)("BrHoAcNo")), BrHoAcNo, "New BrHoAcNo: " & BrHoAcNo, HOAccountNumber, 0, WorkingDate, Me.CorrectedOpr, Me.CorrectedOpr, 1, Me.CorrectedNode, DBNull.Value, BranchCode, HOAccountNumber, Nothing, Nothing)
			End If
			
			rsChanged = Nothing
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
		End Try
	End Sub

	' 1 when the account exists and is open for transactions, else 0.
	Private Function IsValidAcCode(ByVal pAcNo As Double) As Short
		Dim objAccount As New bAccounts
		Try
			' AndAlso checks IsValidAccount only after GetRecord has loaded the account, so an
			' unknown number returns 0 without querying the empty object.
			If objAccount.GetRecord(pAcNo, Nothing, 0, 0, False, False) AndAlso objAccount.IsValidAccount Then Return 1
			Return 0
		Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidAcCode", gModuleName)
		End Try
	End Function
End Class
