' Holds one ECS mandate as a set of properties and moves them to and from a single DataTable row
' through the dECSMANDATE data object. GetRecord loads a table into rsMain, and FillProperties
' copies its first row into the properties. InsertUpdateRecord works the other way: it makes sure
' rsMain holds a row, FillRs copies the properties into it, and the table goes to the data object
' to be saved, after which the properties are reloaded from it. rsMain is the shared state, so an
' Update needs an earlier successful GetRecord, because it reads row 0. GenerateMandateNo reads
' AcNo, so AcNo must be set before it is called.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Transactions

Partial Public Class bECSMANDATE
	Inherits BusinessCommon
	
	''' <summary>
	''' Table from the last GetRecord call. FillProperties reads its row 0, FillRs writes row 0, and
	''' InsertUpdateRecord passes the whole table to the data object, so it must hold at least one
	''' row before any save.
	''' </summary>
	Dim rsMain As New DataTable
	''' <summary>
	''' This name is passed to LANVOVEXError by every method to identify where an error came from.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bECSMandate"
	''' <summary>
	''' Read by InsertUpdateRecord. When both are False, an Update that finds Authorised at 0 sets
	''' it to 2 before saving.
	''' </summary>
	Dim blnPass, blnReject As Boolean
    Public AddEdit As DataUpdateEnum
	Public ErrorStr As String
	Public iBatchID As Integer
	
	'local variable(s) to hold property value(s)
	Private bFieldsUpdated As Boolean  ' to decide DATA is updated or not
	Private mvarAuto As Integer
	Private mvarBranchCode As Integer
	Private mvarAcNo As Decimal
	Private mvarMandateNo As Short
	Private mvarEffectiveDate As Date
	Private mvarValidUpTo As Date
	Private mvarLimitAmount As Decimal
	Private mvarUserNumber As Integer
	Private mvarUserName As String
	Private mvarPaymentType As Short
	Private mvarChargesPattern As Integer
	Private mvarChargesAmt As Decimal
	Private mvarRemarks As String
	Private mvarOpr As Short
	Private mvarSpr As Short
	Private mvarAuthorised As Short
	Private mvarStatus As Short
	Private mvarTotalAmtDr As Decimal
	''' <summary>
	''' Kept as Object so it can hold DBNull.Value as well as a date. FillRs checks it with IsDate
	''' and writes null for anything that is not a date.
	''' </summary>
	Private mvarLastDrDate As Object
	Private mvarEntryNode As Short
	Private mvarAuthoNode As Short
	Private mvarECSFreq As Short
	''' <summary>
	''' Object for the same reason as mvarLastDrDate: FillProperties stores DBNull.Value here when
	''' the column is null.
	''' </summary>
	Private mvarECSExecutionDate As Object
    Private mvarDelOpr As Short
    Private mvarDelSpr As Short
    ''' <summary>
    ''' Object so a null DelDate survives a load and save; FillRs writes null unless IsDate accepts
    ''' the value.
    ''' </summary>
    Private mvarDelDate As Object
    Private mvarDelAuthorised As Short
	
	
	''' <summary>
	''' Loaded from the "Auto" column by FillProperties but not written back by FillRs, so changing
	''' it has no effect on a save.
	''' </summary>
	Public Property Auto_Renamed() As Integer
		Get
			Auto_Renamed = mvarAuto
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
	
	
	Public Property AcNo() As Decimal
		Get
			AcNo = mvarAcNo
		End Get
		Set(ByVal Value As Decimal)
			mvarAcNo = Value
		End Set
	End Property
	
	
	Public Property MandateNo() As Short
		Get
			MandateNo = mvarMandateNo
		End Get
		Set(ByVal Value As Short)
			mvarMandateNo = Value
		End Set
	End Property
	
	
	Public Property EffectiveDate() As Date
		Get
			EffectiveDate = mvarEffectiveDate
		End Get
		Set(ByVal Value As Date)
			mvarEffectiveDate = Value
		End Set
	End Property
	
	
	Public Property ValidUpTo() As Date
		Get
			ValidUpTo = mvarValidUpTo
		End Get
		Set(ByVal Value As Date)
			mvarValidUpTo = Value
		End Set
	End Property
	
	
	Public Property LimitAmount() As Decimal
		Get
			LimitAmount = mvarLimitAmount
		End Get
		Set(ByVal Value As Decimal)
			mvarLimitAmount = Value
		End Set
	End Property
	
	
	Public Property UserNumber() As Integer
		Get
			UserNumber = mvarUserNumber
		End Get
		Set(ByVal Value As Integer)
			mvarUserNumber = Value
		End Set
	End Property
	
	
	Public Property UserName() As String
		Get
			UserName = mvarUserName
		End Get
		Set(ByVal Value As String)
			mvarUserName = Value
		End Set
	End Property
	
	
	Public Property PaymentType() As Short
		Get
			PaymentType = mvarPaymentType
		End Get
		Set(ByVal Value As Short)
			mvarPaymentType = Value
		End Set
	End Property
	
	
	Public Property ChargesPattern() As Integer
		Get
			ChargesPattern = mvarChargesPattern
		End Get
		Set(ByVal Value As Integer)
			mvarChargesPattern = Value
		End Set
	End Property
	
	
	Public Property ChargesAmt() As Decimal
		Get
			ChargesAmt = mvarChargesAmt
		End Get
		Set(ByVal Value As Decimal)
			mvarChargesAmt = Value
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
	
	
	Public Property Opr() As Short
		Get
			Opr = mvarOpr
		End Get
		Set(ByVal Value As Short)
			mvarOpr = Value
		End Set
	End Property
	
	
	Public Property Spr() As Short
		Get
			Spr = mvarSpr
		End Get
		Set(ByVal Value As Short)
			mvarSpr = Value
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
	
	
	Public Property Status() As Short
		Get
			Status = mvarStatus
		End Get
		Set(ByVal Value As Short)
			mvarStatus = Value
		End Set
	End Property
	
	
	Public Property TotalAmtDr() As Decimal
		Get
			TotalAmtDr = mvarTotalAmtDr
		End Get
		Set(ByVal Value As Decimal)
			mvarTotalAmtDr = Value
		End Set
	End Property
	
	
	Public Property LastDrDate() As Object
		Get
			LastDrDate = mvarLastDrDate
		End Get
		Set(ByVal Value As Object)
			mvarLastDrDate = Value
		End Set
	End Property
	
	
	Public Property EntryNode() As Short
		Get
			EntryNode = mvarEntryNode
		End Get
		Set(ByVal Value As Short)
			mvarEntryNode = Value
		End Set
	End Property
	
	
	Public Property AuthoNode() As Short
		Get
			AuthoNode = mvarAuthoNode
		End Get
		Set(ByVal Value As Short)
			mvarAuthoNode = Value
		End Set
	End Property
	
	
	Public Property ECSFreq() As Short
		Get
			ECSFreq = mvarECSFreq
		End Get
		Set(ByVal Value As Short)
			mvarECSFreq = Value
		End Set
	End Property
	
	
	Public Property ECSExecutionDate() As Object
		Get
			ECSExecutionDate = mvarECSExecutionDate
		End Get
		Set(ByVal Value As Object)
			mvarECSExecutionDate = Value
		End Set
	End Property
    Public Property DelOpr() As Short
        Get
            DelOpr = mvarDelOpr
        End Get
        Set(ByVal value As Short)
            mvarDelOpr = value
        End Set
    End Property

    Public Property DelSpr() As Short
        Get
            DelSpr = mvarDelSpr
        End Get
        Set(ByVal value As Short)
            mvarDelSpr = value
        End Set
    End Property

    Public Property DelDate() As Object
        Get
            DelDate = mvarDelDate
        End Get
        Set(ByVal value As Object)
            mvarDelDate = value
        End Set
    End Property

    Public Property DelAuthorised() As Short
        Get
            DelAuthorised = mvarDelAuthorised
        End Get
        Set(ByVal value As Short)
            mvarDelAuthorised = value
        End Set
    End Property

    ''' <summary>
    ''' The data object's result always replaces rsMain, even when it has no rows. On False the
    ''' properties keep their earlier values, which is what lets InsertUpdateRecord fetch an empty
    ''' schema table without wiping what the caller set.
    ''' </summary>
    Public Function GetRecord(Optional ByVal strSql As String = "") As Boolean
        Dim objData As New dECSMANDATE
        Try
            rsMain = objData.GetRecord(strSql)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            ' Any failure, including one from the data object, is wrapped with this method's name
            ' and module name before being rethrown.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
	
	
	''' <summary>
	''' Only row 0 is read. DBNull maps to 0 for numbers and "" for strings. The date fields take
	''' the column value, or DBNull.Value when null (Nothing for EffectiveDate and ValidUpTo).
	''' </summary>
	Private Sub FillProperties()
		Dim RsTemp As DataTable
		Try
			' RsTemp points at the same table as rsMain, not a copy, so reads here see exactly
			' what GetRecord loaded.
			RsTemp = rsMain
			
			
			' With Option Strict Off, each Object from the row is converted implicitly to the
			' property's type. A value that does not fit, such as a number too large for a Short,
			' raises an error that goes out through the Catch below.
			Auto_Renamed = IIf(IsDBNull(RsTemp.Rows(0).Item("Auto")), 0, RsTemp.Rows(0).Item("Auto"))
			
			BranchCode = IIf(IsDBNull(RsTemp.Rows(0).Item("BranchCode")), 0, RsTemp.Rows(0).Item("BranchCode"))
			
			AcNo = IIf(IsDBNull(RsTemp.Rows(0).Item("AcNo")), 0, RsTemp.Rows(0).Item("AcNo"))
			
			MandateNo = IIf(IsDBNull(RsTemp.Rows(0).Item("MandateNo")), 0, RsTemp.Rows(0).Item("MandateNo"))
			
			' Nothing for a Date is DateTime.MinValue, the first day of year 1. That is the value
			' FillRs compares against.
			EffectiveDate = IIf(IsDBNull(RsTemp.Rows(0).Item("EffectiveDate")), Nothing, RsTemp.Rows(0).Item("EffectiveDate"))
			
			ValidUpTo = IIf(IsDBNull(RsTemp.Rows(0).Item("ValidUpTo")), Nothing, RsTemp.Rows(0).Item("ValidUpTo"))
			
			LimitAmount = IIf(IsDBNull(RsTemp.Rows(0).Item("LimitAmount")), 0, RsTemp.Rows(0).Item("LimitAmount"))
			
			UserNumber = IIf(IsDBNull(RsTemp.Rows(0).Item("UserNumber")), 0, RsTemp.Rows(0).Item("UserNumber"))
			
			UserName = IIf(IsDBNull(RsTemp.Rows(0).Item("UserName")), "", RsTemp.Rows(0).Item("UserName"))
			
			PaymentType = IIf(IsDBNull(RsTemp.Rows(0).Item("PaymentType")), 0, RsTemp.Rows(0).Item("PaymentType"))
			
			ChargesPattern = IIf(IsDBNull(RsTemp.Rows(0).Item("ChargesPattern")), 0, RsTemp.Rows(0).Item("ChargesPattern"))
			
			ChargesAmt = IIf(IsDBNull(RsTemp.Rows(0).Item("ChargesAmt")), 0, RsTemp.Rows(0).Item("ChargesAmt"))
			
			Remarks = IIf(IsDBNull(RsTemp.Rows(0).Item("Remarks")), "", RsTemp.Rows(0).Item("Remarks"))
			
			Opr = IIf(IsDBNull(RsTemp.Rows(0).Item("Opr")), 0, RsTemp.Rows(0).Item("Opr"))
			
			Spr = IIf(IsDBNull(RsTemp.Rows(0).Item("Spr")), 0, RsTemp.Rows(0).Item("Spr"))
			
			Authorised = IIf(IsDBNull(RsTemp.Rows(0).Item("Authorised")), 0, RsTemp.Rows(0).Item("Authorised"))
			
			Status = IIf(IsDBNull(RsTemp.Rows(0).Item("Status")), 0, RsTemp.Rows(0).Item("Status"))
			
			TotalAmtDr = IIf(IsDBNull(RsTemp.Rows(0).Item("TotalAmtDr")), 0, RsTemp.Rows(0).Item("TotalAmtDr"))
			
			' DBNull.Value is stored as is in this Object property, so a later FillRs sees IsDate
			' fail and writes null again.
			LastDrDate = IIf(IsDBNull(RsTemp.Rows(0).Item("LastDrDate")), DBNull.Value, RsTemp.Rows(0).Item("LastDrDate"))
			
			EntryNode = IIf(IsDBNull(RsTemp.Rows(0).Item("EntryNode")), 0, RsTemp.Rows(0).Item("EntryNode"))
			
			AuthoNode = IIf(IsDBNull(RsTemp.Rows(0).Item("AuthoNode")), 0, RsTemp.Rows(0).Item("AuthoNode"))
			
			ECSFreq = IIf(IsDBNull(RsTemp.Rows(0).Item("ECSFreq")), 0, RsTemp.Rows(0).Item("ECSFreq"))
			
			ECSExecutionDate = IIf(IsDBNull(RsTemp.Rows(0).Item("ECSExecutionDate")), DBNull.Value, RsTemp.Rows(0).Item("ECSExecutionDate"))

            DelOpr = IIf(IsDBNull(RsTemp.Rows(0).Item("DelOpr")), 0, RsTemp.Rows(0).Item("DelOpr"))

            DelSpr = IIf(IsDBNull(RsTemp.Rows(0).Item("DelSpr")), 0, RsTemp.Rows(0).Item("DelSpr"))

            DelAuthorised = IIf(IsDBNull(RsTemp.Rows(0).Item("DelAuthorised")), 0, RsTemp.Rows(0).Item("DelAuthorised"))

            DelDate = IIf(IsDBNull(RsTemp.Rows(0).Item("DelDate")), DBNull.Value, RsTemp.Rows(0).Item("DelDate"))
            ' Only the local reference is cleared; rsMain still holds the table.
            RsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
	End Sub
	''' <summary>
	''' Writes every property except Auto_Renamed into row 0 of rsMain, so that row must exist. Most
	''' fields turn 0 or "" into null: for example, LimitAmount 0 is stored as DBNull, while 2500 is
	''' stored as 2500. Opr, Spr, Status, ECSFreq and the three Del number fields are written as
	''' they are, so 0 stays 0. BranchCode is also written as its own value, 0 included.
	''' </summary>
	Private Sub FillRs()
		Dim RsTemp As DataTable
		Try
			RsTemp = rsMain
			
            RsTemp.Rows(0).Item("BranchCode") = IIf(BranchCode() = 0, 0, BranchCode())
			
            RsTemp.Rows(0).Item("AcNo") = IIf(AcNo() = 0, DBNull.Value, AcNo())
			
            RsTemp.Rows(0).Item("MandateNo") = IIf(MandateNo() = 0, DBNull.Value, MandateNo())
			
            ' Both dates are written as they are; an unset date (loaded from null) is written as null.
            RsTemp.Rows(0).Item("EffectiveDate") = IIf(EffectiveDate = Nothing, DBNull.Value, EffectiveDate)
			
            RsTemp.Rows(0).Item("ValidUpTo") = IIf(ValidUpTo = Nothing, DBNull.Value, ValidUpTo)
			
            RsTemp.Rows(0).Item("LimitAmount") = IIf(LimitAmount() = 0, DBNull.Value, LimitAmount())
			
            RsTemp.Rows(0).Item("UserNumber") = IIf(UserNumber() = 0, DBNull.Value, UserNumber())
			
            RsTemp.Rows(0).Item("UserName") = IIf(UserName() = "", DBNull.Value, UserName())
			
            RsTemp.Rows(0).Item("PaymentType") = IIf(PaymentType() = 0, DBNull.Value, PaymentType())
			
            RsTemp.Rows(0).Item("ChargesPattern") = IIf(ChargesPattern() = 0, DBNull.Value, ChargesPattern())
			
            RsTemp.Rows(0).Item("ChargesAmt") = IIf(ChargesAmt() = 0, DBNull.Value, ChargesAmt())
			
            RsTemp.Rows(0).Item("Remarks") = IIf(Remarks() = "", DBNull.Value, Remarks())
			
            RsTemp.Rows(0).Item("Opr") = Opr()
			
            RsTemp.Rows(0).Item("Spr") = Spr()
			
            RsTemp.Rows(0).Item("Authorised") = IIf(Authorised() = 0, DBNull.Value, Authorised())
			
            RsTemp.Rows(0).Item("Status") = Status()
			
            RsTemp.Rows(0).Item("TotalAmtDr") = IIf(TotalAmtDr() = 0, DBNull.Value, TotalAmtDr())
			
			' IsDate is True only for a date or a string that parses as one. DBNull.Value, Nothing
			' or any other object therefore falls through to the null branch.
			If IsDate(mvarLastDrDate) Then
                RsTemp.Rows(0).Item("LastDrDate") = IIf(IsNothing(mvarLastDrDate), DBNull.Value, mvarLastDrDate)
			Else
                RsTemp.Rows(0).Item("LastDrDate") = DBNull.Value
			End If
			
            RsTemp.Rows(0).Item("EntryNode") = IIf(EntryNode() = 0, DBNull.Value, EntryNode())
			
            RsTemp.Rows(0).Item("AuthoNode") = IIf(AuthoNode() = 0, DBNull.Value, AuthoNode())
			
            RsTemp.Rows(0).Item("ECSFreq") = mvarECSFreq
			
			' The same date test as LastDrDate: a stored DBNull or Nothing becomes a null column
			' value.
			If IsDate(mvarECSExecutionDate) Then
                RsTemp.Rows(0).Item("ECSExecutionDate") = mvarECSExecutionDate
			Else
                RsTemp.Rows(0).Item("ECSExecutionDate") = DBNull.Value
            End If

            If IsDate(mvarDelDate) Then
                RsTemp.Rows(0).Item("DelDate") = mvarDelDate
            Else
                RsTemp.Rows(0).Item("DelDate") = DBNull.Value
            End If

            ' These three are written without a zero-to-null mapping, so a mandate that was never
            ' deleted is saved with 0 in each.
            RsTemp.Rows(0).Item("DelOpr") = mvarDelOpr
            RsTemp.Rows(0).Item("DelSpr") = mvarDelSpr
            RsTemp.Rows(0).Item("DelAuthorised") = mvarDelAuthorised

            RsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub
	''' <summary>
	''' Any failure is rethrown through LANVOVEXError with this method's name.
	''' </summary>
	Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
		bFieldsUpdated = False
		Dim blnrecordExists As Boolean
		Dim objData As dECSMANDATE
		Dim DrChecking As Short
        Dim WorkingDate As Object

        Try
            objData = New dECSMANDATE
            WorkingDate = FetchWorkingDate(BranchCode)

            ' Guards against rsMain having been set to Nothing, so the Insert branch always has a
            ' table to fill.
            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then

                ' The "where 1=2" condition matches no row, so GetRecord returns an empty table
                ' with the ECSMandate columns and returns False, which leaves the caller's
                ' properties untouched. Adding a fresh row gives FillRs a row 0 to fill.
                GetRecord(dbHelper.GetSelectQuery("ECSMandate") & " where 1=2")
                Dim drNew As DataRow = rsMain.NewRow
                rsMain.Rows.Add(drNew)

            End If
            ' An Update relies on rsMain still holding the row loaded by an earlier GetRecord.
            ' BranchCode is taken back from that row, overriding whatever the property was set to.
            If UpdateMode = DataUpdateEnum.Update Then
                BranchCode = rsMain.Rows(0)("BranchCode")
                DrChecking = Authorised
                ' For example, if a mandate was loaded with Authorised 0 and neither flag is set,
                ' it is saved with Authorised 2. If either flag is True, Authorised is saved
                ' unchanged.
                If blnPass = False And blnReject = False Then
                    If Authorised = 0 Then
                        Authorised = 2
                    End If
                End If
            End If
            FillRs()

            'Inserts a new record or updates an existing record
            'Returns True on successful Insert/Updation ,False incase of an error
            blnrecordExists = objData.InsertUpdateRecord(rsMain)

            If blnrecordExists Then
                ' Properties are refreshed from rsMain after a successful save, so any values the
                ' data object left in the row are what the caller sees.
                FillProperties()
                If blnPass = False And blnReject = False Then
                    If UpdateMode = DataUpdateEnum.Update Then
                        ' When it runs, this step writes 2 straight into the row's Authorised
                        ' column and saves again. The result of that second save replaces the
                        ' first one.
                        If bFieldsUpdated = True Then
                            If Authorised = 0 Then
                                rsMain.Rows(0)("Authorised") = 2
                                blnrecordExists = objData.InsertUpdateRecord(rsMain)
                            End If
                        End If
                    End If
                End If
            End If

            If blnrecordExists Then
                If UpdateMode = DataUpdateEnum.Update Then
                End If
            End If
            bFieldsUpdated = False
            ' Returns the result of the last save that ran: the first save, or the second one when
            ' that step ran.
            InsertUpdateRecord = blnrecordExists

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ' Runs on success and on error alike; it only drops the local reference to the data
            ' object.
            objData = Nothing
        End Try

    End Function
    ''' <summary>
    ''' The number comes from the data object, based on the current AcNo, so AcNo must be set first.
    ''' The result is not stored in MandateNo here; the caller has to assign it before saving.
    ''' </summary>
    Public Function GenerateMandateNo() As Int16

        Dim objData As New dECSMANDATE
        Try
            GenerateMandateNo = objData.GenerateMandateNo(mvarAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateMandateNo", gModuleName)
        Finally
            objData = Nothing
        End Try

    End Function

End Class
