' Holds one customer freeze record as a set of properties and moves it to and from a cached
' DataTable that the dCustomerFreez data object loads and saves. GetRecord and GetRecordByCustNo
' load rsMain and copy row 0 into the fields through FillProperties. InsertUpdateRecord goes the
' other way: FillRs copies the fields into row 0, the data object saves the table, and on success
' the fields are reloaded from row 0. rsMain is shared state, so a load followed by a save updates
' that same row, while Insert mode or an empty cache builds a fresh one-row table first.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Public Class bCustomerFreez
	Inherits BusinessCommon
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerFreez"

	'property variable
	Private mvarAuto As Integer
	''' <summary>
	''' Backing fields for the public properties; FillProperties and FillRs read and write them
	''' directly and do not go through the property setters.
	''' </summary>
	Private mvarCustNo As Integer
	Private mvarWorkingDate As Date
	Private mvarReason As String
	Private mvarIsFreez As Short
	Private mvarOperator As Integer
	Private mvarEntryNode As Integer
	Private mvarEntrytime As Date
	Private mvarStatus As Short
	Private mvarAuthorised As Short
	Private mvarSupervisor As Integer
	Private mvarAuthoNode As Integer
    Private mvarAuthorisetime As Date

    ''' <summary>
    ''' Date and reason from the second row returned by GetRecordByCustNo; they are reset to Nothing
    ''' and an empty string when there is no second row.
    ''' </summary>
    Public PrevDate As Date
    Public PrevReason As String
    Private mvarFreezType As Short
    ''' <summary>
    ''' Messages are appended with a trailing "|" and this class never clears them, so the text
    ''' builds up across calls on the same instance.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Table from the last load or save; row 0 is the row that both FillProperties and FillRs work
    ''' on.
    ''' </summary>
    Private rsMain As DataTable  'ADO.Recordset
	Public iBatchID As Integer

	'Property code & fillrecord added  28 Oct 2002
	Public Property Auto() As Integer
		Get
			Auto = mvarAuto
		End Get
		Set(ByVal Value As Integer)
			mvarAuto = Value
		End Set
	End Property

	Public Property CustNo() As Integer
		Get
			CustNo = mvarCustNo
		End Get
		Set(ByVal Value As Integer)
			mvarCustNo = Value
		End Set
	End Property

	Public Property WorkingDate() As Date
		Get
			WorkingDate = mvarWorkingDate
		End Get
		Set(ByVal Value As Date)
			mvarWorkingDate = Value
		End Set
	End Property

	Public Property Reason() As String
		Get
			Reason = mvarReason
		End Get
		Set(ByVal Value As String)
			mvarReason = Value
		End Set
	End Property

	Public Property IsFreez() As Short
		Get
			IsFreez = mvarIsFreez
		End Get
		Set(ByVal Value As Short)
			mvarIsFreez = Value
		End Set
	End Property

	Public Property OperatorId() As Integer
		Get
			OperatorId = mvarOperator
		End Get
		Set(ByVal Value As Integer)
			mvarOperator = Value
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

	Public Property Entrytime() As Date
		Get
			Entrytime = mvarEntrytime
		End Get
		Set(ByVal Value As Date)
			mvarEntrytime = Value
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

	Public Property Authorised() As Short
		Get
			Authorised = mvarAuthorised
		End Get
		Set(ByVal Value As Short)
			mvarAuthorised = Value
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

	Public Property AuthoNode() As Integer
		Get
			AuthoNode = mvarAuthoNode
		End Get
		Set(ByVal Value As Integer)
			mvarAuthoNode = Value
		End Set
	End Property

	Public Property Authorisetime() As Date
		Get
			Authorisetime = mvarAuthorisetime
		End Get
		Set(ByVal Value As Date)
			mvarAuthorisetime = Value
		End Set
	End Property

	Public Property FreezType() As Short
		Get
			FreezType = mvarFreezType
		End Get
		Set(ByVal Value As Short)
			mvarFreezType = Value
		End Set
	End Property

	''' <summary>
	''' Needs rsMain to hold at least one row, otherwise the Rows(0) access throws and the error is
	''' wrapped by LANVOVEXError.
	''' </summary>
	Private Sub FillProperties()
		Try
            With rsMain
                ' IIf returns Object, and assigning it to typed fields depends on Option Strict
                ' Off for the implicit conversion; a DBNull column becomes 0 or an empty string.
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                mvarCustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                mvarWorkingDate = GetDateFromDB(.Rows(0).Item("WorkingDate"))
                mvarReason = IIf(IsDBNull(.Rows(0).Item("Reason")), "", .Rows(0).Item("Reason"))
                mvarIsFreez = IIf(IsDBNull(.Rows(0).Item("IsFreez")), 0, .Rows(0).Item("IsFreez"))
                mvarOperator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                mvarEntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))
                mvarEntrytime = GetDateFromDB(.Rows(0).Item("Entrytime"))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                mvarAuthorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                mvarSupervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                mvarAuthoNode = IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode"))
                mvarAuthorisetime = GetDateFromDB(.Rows(0).Item("Authorisetime"))
                mvarFreezType = IIf(IsDBNull(.Rows(0).Item("FreezType")), 0, .Rows(0).Item("FreezType"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
	End Sub

	''' <summary>
	''' Mirror of FillProperties: a zero number or empty Reason is written as DBNull, so a value of
	''' 0 is stored as null and reads back as 0.
	''' </summary>
	Private Sub FillRs()
		Try
            With rsMain
                ' Auto and CustNo are written as they are, even when they are zero, unlike the
                ' other numeric columns.
                .Rows(0).Item("Auto") = mvarAuto
                .Rows(0).Item("CustNo") = mvarCustNo
                .Rows(0).Item("WorkingDate") = GetDateForDB(mvarWorkingDate)
                .Rows(0).Item("Reason") = IIf(mvarReason = "", DBNull.Value, mvarReason)
                .Rows(0).Item("IsFreez") = IIf(mvarIsFreez = 0, DBNull.Value, mvarIsFreez)
                .Rows(0).Item("Operator") = IIf(mvarOperator = 0, DBNull.Value, mvarOperator)
                .Rows(0).Item("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
                .Rows(0).Item("Entrytime") = GetDateForDB(mvarEntrytime)
                .Rows(0).Item("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
                .Rows(0).Item("Authorised") = IIf(mvarAuthorised = 0, DBNull.Value, mvarAuthorised)
                .Rows(0).Item("Supervisor") = IIf(mvarSupervisor = 0, DBNull.Value, mvarSupervisor)
                .Rows(0).Item("AuthoNode") = IIf(mvarAuthoNode = 0, DBNull.Value, mvarAuthoNode)
                .Rows(0).Item("Authorisetime") = GetDateForDB(mvarAuthorisetime)
                .Rows(0).Item("FreezType") = IIf(mvarFreezType = 0, DBNull.Value, mvarFreezType)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False and leaves the properties unchanged when no row matches, because the function
    ''' result is never set on that path.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim mobjData As dCustomerFreez
        Try
            mobjData = New dCustomerFreez
            rsMain = mobjData.GetRecord(pAutoNo)

            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            mobjData = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim mobjData As dCustomerFreez
        Try
            mobjData = New dCustomerFreez
            ' For an insert, or when nothing has been loaded yet, GetRecord(0) replaces rsMain
            ' with the table the data object returns, and a blank row is added to it so that
            ' FillRs has a row 0 to write into.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' Checks that the same user did not both enter and authorise the record. For example,
            ' OperatorId 12 and Supervisor 12 on an authorised record adds Msg0414 to ErrorStr and
            ' returns False without saving.
            If Me.Authorised = AuthorisedEnum.Authorised Then
                If Me.OperatorId = Me.Supervisor Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0414") & "|"
                    InsertUpdateRecord = False
                    Exit Function
                End If
            End If

            FillRs()
            InsertUpdateRecord = mobjData.InsertUpdateRecord(rsMain)

            ' After a successful save the fields are reloaded from row 0, so they match the row as
            ' the data object left it.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            mobjData = Nothing
        End Try
    End Function

    Public Function GetRecordByCustNo(ByVal pCustNo As Integer) As Boolean
        Dim mobjData As dCustomerFreez
        Try
            mobjData = New dCustomerFreez
            rsMain = mobjData.GetRecordByCustNo(pCustNo)

            ' Row 0 fills the properties, and row 1, if there is one, supplies PrevDate and
            ' PrevReason, so the result depends on the row order the data object returns.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByCustNo = True
            End If
            If rsMain.Rows.Count > 1 Then
                PrevDate = GetDateFromDB(rsMain.Rows(1).Item("WorkingDate"))
                PrevReason = IIf(IsDBNull(rsMain.Rows(1).Item("Reason")), "", rsMain.Rows(1).Item("Reason"))
            Else
                ' Nothing for a Date is its default value, DateTime.MinValue, not a null.
                PrevDate = Nothing
                PrevReason = ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustNo", gModuleName)
        Finally
            mobjData = Nothing
        End Try
    End Function
End Class
