' Loads, edits, saves and validates one credit entry of a forward-clearing multiple-credit
' transaction. GetRecord fetches rows through dTrnForwardClgMultipleCredit into rsMain and copies
' row 0 into the property fields. InsertUpdateRecord copies the fields back into row 0 and hands
' the table to the data layer. On update, GetRecord must run first so that rsMain holds the row
' being changed. IsValid checks the credit account, collects pipe-terminated messages in ErrorStr
' and caches the account name that CreditAcName exposes.
Option Strict Off
Option Explicit On


Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Utils


Public Class bTrnFwdClgMultipleCredit
	Inherits BusinessCommon

	''' <summary>
	''' Passed to LANVOVEXError in each Catch, so a wrapped exception names this class along with
	''' the method name.
	''' </summary>
	Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc." & "bTrnFwdClgMultipleCredit"
    ''' <summary>
    ''' Message texts from IsValid, each followed by "|"; IsValid resets it to "" at the start of
    ''' every call, so it reflects only the latest check.
    ''' </summary>
    Public ErrorStr As String

	'local variable to hold property values
	Private mvarAuto As Integer 'local copy
	Private mvarTrnDate As Object 'local copy
	Private mvarBranchCode As Integer 'local copy
	Private mvarCreditID As Short 'local copy
	Private mvarAcno As Double 'local copy
	Private mvarCreditAcno As Double 'local copy
	Private mvarAmount As Decimal 'local copy
	Private mvarCreditVoucherNature As Short 'local copy
	Private mvarCreditVoucherRefer As String 'local copy
	Private mvarCreditSingleSlip As Short 'local copy
	Private mvarCreditDate As Object 'local copy
	Private mvarParticulars As String 'local copy
	Private mvarMergeStatus As Short 'local copy
	Private mvarValueAuto As Integer 'local copy
	Private mvarValueDate As Object 'local copy
    ''' <summary>
    ''' Set by IsValidAccount to the trimmed account name, and cleared first, so it stays "" when
    ''' the account lookup finds nothing.
    ''' </summary>
    Private mvarCrAcnoName As String

	''' <summary>
	''' Table from the most recent GetRecord; FillProperties and FillRs use only Rows(0), so it must
	''' hold at least one row before either runs.
	''' </summary>
	Private rsMain As DataTable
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


	Public Property Amount() As Decimal
		Get
			Amount = mvarAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarAmount = Value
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


	Public Property Particulars() As String
		Get
			Particulars = mvarParticulars
		End Get
		Set(ByVal Value As String)
			mvarParticulars = Value
		End Set
	End Property


	Public Property MergeStatus() As Short
		Get
			MergeStatus = mvarMergeStatus
		End Get
		Set(ByVal Value As Short)
			mvarMergeStatus = Value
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

    Public ReadOnly Property CreditAcName() As String
        Get
            Return mvarCrAcnoName
        End Get
    End Property
    ''' <summary>
    ''' Maps DB nulls to defaults: numbers become 0, text becomes "", and the three date fields keep
    ''' DBNull.Value, which is why they are typed Object. With Option Strict Off, each IIf result is
    ''' converted implicitly to the property's type.
    ''' </summary>
    Private Sub FillProperties()

        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0)("TrnDate")), System.DBNull.Value, rsMain.Rows(0)("TrnDate"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            CreditID = IIf(IsDBNull(rsMain.Rows(0)("CreditID")), 0, rsMain.Rows(0)("CreditID"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            CreditAcno = IIf(IsDBNull(rsMain.Rows(0)("CreditAcno")), 0, rsMain.Rows(0)("CreditAcno"))
            Amount = IIf(IsDBNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))
            CreditVoucherNature = IIf(IsDBNull(rsMain.Rows(0)("CreditVoucherNature")), 0, rsMain.Rows(0)("CreditVoucherNature"))
            CreditVoucherRefer = IIf(IsDBNull(rsMain.Rows(0)("CreditVoucherRefer")), "", rsMain.Rows(0)("CreditVoucherRefer"))
            CreditSingleSlip = IIf(IsDBNull(rsMain.Rows(0)("CreditSingleSlip")), 0, rsMain.Rows(0)("CreditSingleSlip"))
            CreditDate = IIf(IsDBNull(rsMain.Rows(0)("CreditDate")), System.DBNull.Value, rsMain.Rows(0)("CreditDate"))
            Particulars = IIf(IsDBNull(rsMain.Rows(0)("Particulars")), "", rsMain.Rows(0)("Particulars"))
            MergeStatus = IIf(IsDBNull(rsMain.Rows(0)("MergeStatus")), 0, rsMain.Rows(0)("MergeStatus"))
            ValueAuto = IIf(IsDBNull(rsMain.Rows(0)("ValueAuto")), 0, rsMain.Rows(0)("ValueAuto"))
            ValueDate = IIf(IsDBNull(rsMain.Rows(0)("ValueDate")), System.DBNull.Value, rsMain.Rows(0)("ValueDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: 0 and "" are written as DBNull, so Amount 0 is stored as NULL and
    ''' Amount 150.25 as 150.25. The dates are copied as they are, DBNull included.
    ''' </summary>
    Private Sub FillRs()

        Try
            ' Row 0 is the row that gets saved. On the insert path this is the newly added row
            ' only when the reload returned no rows.
            dr = rsMain.Rows(0)

            dr("Auto") = IIf(Auto_Renamed = 0, System.DBNull.Value, Auto_Renamed)
            dr("TrnDate") = TrnDate
            dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
            dr("CreditAcno") = IIf(CreditAcno = 0, System.DBNull.Value, CreditAcno)
            dr("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
            dr("CreditVoucherNature") = IIf(CreditVoucherNature = 0, System.DBNull.Value, CreditVoucherNature)
            dr("CreditVoucherRefer") = IIf(CreditVoucherRefer = "", System.DBNull.Value, CreditVoucherRefer)
            dr("CreditSingleSlip") = IIf(CreditSingleSlip = 0, System.DBNull.Value, CreditSingleSlip)
            dr("CreditDate") = CreditDate
            dr("Particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
            dr("MergeStatus") = IIf(MergeStatus = 0, System.DBNull.Value, MergeStatus)
            dr("ValueAuto") = IIf(ValueAuto = 0, System.DBNull.Value, ValueAuto)
            dr("ValueDate") = ValueDate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row is found; exceptions are wrapped by LANVOVEXError with the module
    ''' name.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, ByVal vrTrnDate As Object, ByVal lgBranchId As Integer, ByVal intCrSrNo As Short) As Boolean

        Dim dbTrnFwdClgMultipleCredit As dTrnForwardClgMultipleCredit
        Try
            dbTrnFwdClgMultipleCredit = New dTrnForwardClgMultipleCredit

            ' Replaces rsMain even when no rows come back, so a later FillRs works on whatever
            ' this call returned.
            rsMain = dbTrnFwdClgMultipleCredit.GetRecord(lgAuto, vrTrnDate, lgBranchId, intCrSrNo, "")

            ' Under Option Strict Off, a nonzero count converts to True. With zero rows, the
            ' function returns its default False and the properties keep their earlier values.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dbTrnFwdClgMultipleCredit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read here, although it is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim dbTrnFwdClgMultipleCredit As dTrnForwardClgMultipleCredit
        Try
            dbTrnFwdClgMultipleCredit = New dTrnForwardClgMultipleCredit

            ' Or evaluates both sides. Either condition alone forces a fresh table built from the
            ' current TrnDate and BranchCode with Auto 0 and serial 0, followed by an added blank
            ' row.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' If this query does return a row, FillProperties overwrites the values the caller
                ' set before the save.
                GetRecord(0, TrnDate, BranchCode, 0)
                dr = rsMain.NewRow

                rsMain.Rows.Add(dr)
            End If
            ' In update mode, this overwrites row 0 of the table loaded by the caller's earlier
            ' GetRecord with the current property values.
            FillRs()

            ' The data layer's Boolean is returned unchanged as this method's result.
            InsertUpdateRecord = dbTrnFwdClgMultipleCredit.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dbTrnFwdClgMultipleCredit = Nothing
        End Try
    End Function
	''' <summary>
	''' Example: CreditAcno 0 adds the Msg0071 text, returns False and skips the account lookup. A
	''' positive number goes through IsValidAccount, which adds its own messages.
	''' </summary>
	Public Function IsValid() As Boolean

        Try
            ErrorStr = ""

            IsValid = True
            If CreditAcno = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0071") & "|"
                IsValid = False
            End If

            If CreditAcno > 0 Then
                If Not IsValidAccount() Then
                    IsValid = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

	''' <summary>
	''' Looks up CreditAcno through bAccounts. Not found adds Msg0072. When the account is found, a
	''' Closed status adds Msg0073 and a Locked status adds Msg0074, and any other status passes.
	''' Messages are appended to ErrorStr, so text added earlier by IsValid is kept.
	''' </summary>
	Private Function IsValidAccount() As Boolean
        Dim dbAccounts As bAccounts
        Dim blnOutPut As Boolean

        Try
            mvarCrAcnoName = ""

            IsValidAccount = True

            dbAccounts = New bAccounts
            blnOutPut = dbAccounts.GetRecord(CreditAcno, Nothing, 0, 0.0F, True, True)
            If Not blnOutPut Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0072") & "|"
                IsValidAccount = False
            Else
                ' The name is cached before the status test, so CreditAcName is filled even for a
                ' closed or locked account.
                mvarCrAcnoName = Trim(dbAccounts.Name)
                Select Case dbAccounts.Status
                    Case EnumClass.AccountStatusEnum.AccountClosed
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0073") & "|"
                        IsValidAccount = False
                    Case EnumClass.AccountStatusEnum.Locked
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0074") & "|"
                        IsValidAccount = False
                    Case Else
                End Select
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidAccount", g_modName)
        Finally
            ' Releasing the reference in Finally covers both a normal return and a rethrown error.
            dbAccounts = Nothing
        End Try
	End Function

End Class
