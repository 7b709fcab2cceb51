' Holds one credit entry of a Clg multiple-credit transaction: credited account, amount, voucher
' details, particulars and value date, read from and written through dTrnClgMultipleCredit.
' GetRecord loads a table into rsMain, and FillProperties maps row 0 to properties, turning DBNull
' into 0 or empty strings. InsertUpdateRecord runs the reverse mapping in FillRs, where 0 and
' empty strings become DBNull again, then saves the table and reads back CreditID. IsValid checks
' the credit account through bAccounts and gathers messages in ErrorStr. Each data call creates
' its own data object and releases it in Finally.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bTrnClgMultipleCredit
	Inherits BusinessCommon
	
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnClgMultipleCredit"
	
	'local variable(s) to hold property value(s)
	Private mvarAuto As Integer 'local copy
	Private mvarTrnDate As Object 'local copy
	Private mvarBranchCode As Integer 'local copy
	Private mvarCreditID As Short 'local copy
	Private mvarAcno As Double 'local copy
	Private mvarCreditAcno As Double 'local copy
	Private mvarCreditVoucherNature As Short 'local copy
	Private mvarCreditVoucherRefer As String 'local copy
	Private mvarCreditSingleSlip As Short 'local copy
	Private mvarCreditDate As Object 'local copy
	''' <summary>
	''' Backs CreditAcName. GetRecord sets it through gAccountName, IsValidAccount sets it from the
	''' bAccounts record, and each validation first resets it to empty.
	''' </summary>
	Private mvarCrAcnoName As String
    Private mvarAmount As Decimal 'local copy
	Private mvarParticulars As String 'local copy
	Private mvarValueAuto As Integer 'local copy
	Private mvarValueDate As Object 'local copy
	Public ErrorStr As String
	
	''' <summary>
	''' Table from the last GetRecord; FillProperties, FillRs and the CreditID read-back all work on
	''' its row 0.
	''' </summary>
	Private rsMain As DataTable
    ''' <summary>
    ''' Shared by InsertUpdateRecord, which appends it as a new row, and FillRs, which repoints it
    ''' at row 0 before writing.
    ''' </summary>
    Private dr As DataRow
	
	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property
	
	
	
	Public Property TrnDate() As Object
		Get
			TrnDate = mvarTrnDate
		End Get
		Set(ByVal Value As Object)
			mvarTrnDate = Value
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
	
	
	
	Public Property CreditID() As Short
		Get
			CreditID = mvarCreditID
		End Get
		Set(ByVal Value As Short)
			mvarCreditID = Value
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
	
	
	Public Property CreditAcno() As Double
		Get
			CreditAcno = mvarCreditAcno
		End Get
		Set(ByVal Value As Double)
			mvarCreditAcno = Value
		End Set
	End Property
	
	
	Public Property CreditVoucherNature() As Short
		Get
			CreditVoucherNature = mvarCreditVoucherNature
		End Get
		Set(ByVal Value As Short)
			mvarCreditVoucherNature = Value
		End Set
	End Property
	
	
	Public Property CreditVoucherRefer() As String
		Get
			CreditVoucherRefer = mvarCreditVoucherRefer
		End Get
		Set(ByVal Value As String)
			mvarCreditVoucherRefer = Value
		End Set
	End Property
	
	
	Public Property CreditSingleSlip() As Short
		Get
			CreditSingleSlip = mvarCreditSingleSlip
		End Get
		Set(ByVal Value As Short)
			mvarCreditSingleSlip = Value
		End Set
	End Property
	
	
	Public Property CreditDate() As Object
		Get
			CreditDate = mvarCreditDate
		End Get
		Set(ByVal Value As Object)
			mvarCreditDate = Value
		End Set
	End Property
	
	
	Public ReadOnly Property CreditAcName() As String
		Get
            CreditAcName = mvarCrAcnoName
		End Get
	End Property
	
	Public Property Amount() As Decimal
		Get
            Amount = mvarAmount
		End Get
		Set(ByVal Value As Decimal)
            mvarAmount = Value
		End Set
	End Property
	
	
	Public Property Particulars() As String
		Get
			Particulars = mvarParticulars
		End Get
		Set(ByVal Value As String)
			mvarParticulars = Value
		End Set
	End Property
	
	
	
	Public Property ValueAuto() As Integer
		Get
			ValueAuto = mvarValueAuto
		End Get
		Set(ByVal Value As Integer)
			mvarValueAuto = Value
		End Set
	End Property
	
	
	
	Public Property ValueDate() As Object
		Get
			ValueDate = mvarValueDate
		End Get
		Set(ByVal Value As Object)
			mvarValueDate = Value
		End Set
	End Property
	
	''' <summary>
	''' Numeric columns map DBNull to 0 and text columns map it to an empty string. TrnDate,
	''' CreditDate and ValueDate are copied raw and may hold DBNull. Row 0 must exist; GetRecord
	''' checks the row count before calling this.
	''' </summary>
	Private Sub FillProperties()
		
        Try
            Auto_Renamed = IIf(IsDbNull(rsMain.Rows(0).Item("Auto")) = True, 0, rsMain.Rows(0).Item("Auto"))
            TrnDate = rsMain.Rows(0).Item("TrnDate")
            BranchCode = IIf(IsDbNull(rsMain.Rows(0).Item("BranchCode")) = True, 0, rsMain.Rows(0).Item("BranchCode"))
            CreditID = IIf(IsDbNull(rsMain.Rows(0).Item("CreditID")) = True, 0, rsMain.Rows(0).Item("CreditID"))
            Acno = IIf(IsDbNull(rsMain.Rows(0).Item("Acno")) = True, 0, rsMain.Rows(0).Item("Acno"))
            Amount = IIf(IsDbNull(rsMain.Rows(0).Item("Amount")) = True, 0, rsMain.Rows(0).Item("Amount"))
            CreditAcno = IIf(IsDbNull(rsMain.Rows(0).Item("CreditAcno")) = True, 0, rsMain.Rows(0).Item("CreditAcno"))
            CreditVoucherNature = IIf(IsDbNull(rsMain.Rows(0).Item("CreditVoucherNature")) = True, 0, rsMain.Rows(0).Item("CreditVoucherNature"))
            CreditVoucherRefer = IIf(IsDbNull(rsMain.Rows(0).Item("CreditVoucherRefer")) = True, "", rsMain.Rows(0).Item("CreditVoucherRefer"))
            CreditSingleSlip = IIf(IsDbNull(rsMain.Rows(0).Item("CreditSingleSlip")) = True, 0, rsMain.Rows(0).Item("CreditSingleSlip"))
            CreditDate = rsMain.Rows(0).Item("CreditDate")
            Particulars = IIf(IsDbNull(rsMain.Rows(0).Item("Particulars")) = True, "", rsMain.Rows(0).Item("Particulars"))
            ValueAuto = IIf(IsDbNull(rsMain.Rows(0).Item("ValueAuto")) = True, 0, rsMain.Rows(0).Item("ValueAuto"))
            ValueDate = rsMain.Rows(0).Item("ValueDate")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)

        End Try
		
	End Sub
	Private Sub FillRs()
		
		' Reverse of FillProperties, with no Try of its own, so errors surface through
		' InsertUpdateRecord's handler. Any 0 or empty value is stored as DBNull: a DBNull Amount
		' read as 0 is written back as DBNull, while 250.00 is written as is. CreditID is not set
		' here.
		dr = rsMain.Rows(0)
		
        dr.Item("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
		dr.Item("TrnDate") = TrnDate
        dr.Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
        dr.Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
        dr.Item("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
        dr.Item("CreditAcno") = IIf(CreditAcno = 0, System.DBNull.Value, CreditAcno)
        dr.Item("CreditVoucherNature") = IIf(CreditVoucherNature = 0, System.DBNull.Value, CreditVoucherNature)
        ' A Nothing string compares equal to "" in VB, so an unset CreditVoucherRefer or
        ' Particulars is also written as DBNull.
        dr.Item("CreditVoucherRefer") = IIf(CreditVoucherRefer = "", System.DBNull.Value, CreditVoucherRefer)
        dr.Item("CreditSingleSlip") = IIf(CreditSingleSlip = 0, System.DBNull.Value, CreditSingleSlip)
        ' A date is written only when IsDate accepts it; Nothing or a non-date becomes DBNull.
        ' TrnDate above is written without this check.
        dr.Item("CreditDate") = IIf(IsNothing(CreditDate) = False AndAlso IsDate(CreditDate) = True, CreditDate, System.DBNull.Value)
        dr.Item("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
        dr.Item("ValueAuto") = IIf(ValueAuto = 0, System.DBNull.Value, ValueAuto)
		dr.Item("ValueDate") = IIf(IsNothing(ValueDate) = False AndAlso IsDate(ValueDate) = True, ValueDate, System.DBNull.Value)
		
	End Sub
	
	''' <summary>
	''' Matches on Auto, transaction date, branch and credit serial, passing an empty string as the
	''' fifth data-layer argument. A nonzero row count counts as True. On zero rows the function
	''' returns its default False and the properties stay untouched. The ByRef parameters are not
	''' reassigned here.
	''' </summary>
	Public Function GetRecord(ByRef ClgAuto As Integer, ByRef TrnDate As Object, ByRef BranchCode As Integer, ByRef CreditSrNo As Short) As Boolean
		
		
		Dim objData As dTrnClgMultipleCredit
		
		Try
			objData = New dTrnClgMultipleCredit
            rsMain = objData.GetRecord(ClgAuto, TrnDate, BranchCode, CreditSrNo, "")
            If rsMain.Rows.Count Then
                FillProperties()
                ' The account name is looked up separately, from the CreditAcno that
                ' FillProperties has just set.
                mvarCrAcnoName = gAccountName(CreditAcno)
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
		Finally
            objData = Nothing
		End Try
		
	End Function
	
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		
		Dim objData As dTrnClgMultipleCredit
		
		Try
			objData = New dTrnClgMultipleCredit
            ' When nothing is loaded yet, or on Insert, rsMain is reloaded through GetRecord with
            ' serial 0 and a blank row is appended. If that load is empty, the appended row is row
            ' 0, which FillRs then fills.
            If (rsMain Is Nothing) Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(Auto_Renamed, TrnDate, BranchCode, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = False Then
                ' A failed save is raised as an error, so callers get an exception from LANVOVEXError
                ' rather than False.
                Err.Raise(vbObjectError, g_modName, "Data Update Failed")
            Else
                ' After a successful save, CreditID is taken from whatever the data class left in
                ' row 0.
                CreditID = rsMain.Rows(0).Item("CreditID")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
		Finally
            objData = Nothing
		End Try
		
	End Function
	
	''' <summary>
	''' Clears ErrorStr, then requires a nonzero CreditAcno and, for a positive one, a valid
	''' account. Each failure appends a message ending in |, so one call can report several
	''' problems.
	''' </summary>
	Public Function IsValid() As Boolean
		
		Try
			ErrorStr = ""
            IsValid = True
            If CreditAcno = 0 Then 'Check for mandatory-ness
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource2, "Msg0143") & "|"
                IsValid = False
            End If
            If CreditAcno > 0 Then
                If Not IsValidAccount() Then
                    IsValid = False
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        Finally
		End Try
		
	End Function
	
	Private Function IsValidAccount() As Boolean
		
		Dim objAccount As bAccounts
		
        Try
            mvarCrAcnoName = ""
            IsValidAccount = True
            objAccount = New bAccounts

            With objAccount
                
                
                ' A failed lookup adds only Msg0144; the remaining checks run only when the
                ' account is found.
                If .GetRecord(CreditAcno, Nothing, 0, 0, True, True) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0144") & "|" 'Invalid ac no
                    IsValidAccount = False
                Else
                    ' The name is kept even if later checks fail, so CreditAcName shows the last
                    ' account looked up.
                    mvarCrAcnoName = Trim(.Name)
                    ' This check and the type check below both run, so bAccounts' own messages and
                    ' Msg0145 can pile up in ErrorStr together.
                    If Not .IsValidAccount Then
                        ErrorStr = ErrorStr & .ErrorStr
                        IsValidAccount = False
                    End If
                    ' Accepts only BaseType btGlobal, LoanAccounts, btOperative or Term_Deposits,
                    ' or AcType actypeCurGLSubHead. Any other account fails with Msg0145.
                    If .BaseType = BaseTypeEnum.btGlobal Or .BaseType = BaseTypeEnum.LoanAccounts Or .BaseType = BaseTypeEnum.btOperative Or .BaseType = BaseTypeEnum.Term_Deposits Or .AcType = EnumBaseAcTypes.actypeCurGLSubHead Then
                        'Deposit Accounts
                    Else 'Other Accounts
                        IsValidAccount = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource2, "Msg0145") & "|"  'Invalid Ac.Type
                    End If
                End If
            End With

        Catch ex As Exception
			Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
		Finally
            objAccount = Nothing
		End Try
		
	End Function
End Class
