' Keeps one employee record, keyed by Acno and EmpCode, in rsMain and mirrors its first row in the
' properties through FillProperties and FillRS. InsertUpdateRecord chooses a path from AddEdit: an
' add is saved with Authorised 0, while a modify first copies the row as loaded into a history
' table via RecordChanges and is saved with Authorised 2. ReverseCorrectionDetails restores the
' row from that history or deletes it. AuthorisedRecord clears the history and saves or deletes
' the row depending on Status. A modify therefore needs GetRecord first, so that rsMain holds the
' old values RecordChanges copies.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bOtherBankEmpMaster
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bOtherBankEmpMaster"

    'local variable(s) to hold property value(s)
	Private mvarBranchCode As Integer 'local copy
	Private mAcno As Long
	Private mEmpCode As String
	Private mEmpName As String
	Private mDesignation As String
	Private mLimit As Decimal
	Private mBranch As String
	Private mStatus As Single
	Private mOpr As Integer
	Private mSpr As Integer
	Private mAuthorised As Single
		
	''' <summary>
	''' Starts as an empty table rather than Nothing, so InsertUpdateRecord's Nothing test is false
	''' for a fresh object, and non-insert paths depend on GetRecord having loaded a row.
	''' </summary>
	Dim rsMain As DataTable = New DataTable
    ''' <summary>
    ''' Set by the caller to pick the modify or add path in InsertUpdateRecord; an insert forces it
    ''' to Add.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    Public iBatchID As Integer
	Public lngUserID As Integer
	Public bDataChanged As Boolean
    Public objHist As bChangeHistory
	
	
	Public Property BranchCode() As Integer
		Get
			BranchCode = mvarBranchCode
		End Get
		Set(ByVal Value As Integer)
			mvarBranchCode = Value
		End Set
	End Property
	
	Public Property Acno() As Long
		Get
			Acno = mAcno
		End Get
		Set(ByVal Value As Long)
			mAcno = Value
		End Set
	End Property
	
	Public Property EmpCode() As String
		Get
			EmpCode = mEmpCode
		End Get
		Set(ByVal Value As String)
			mEmpCode = Value
		End Set
	End Property
	
	Public Property EmpName() As String
		Get
			EmpName = mEmpName
		End Get
		Set(ByVal Value As String)
			mEmpName = Value
		End Set
	End Property
	
	Public Property Designation() As String
		Get
			Designation = mDesignation
		End Get
		Set(ByVal Value As String)
			mDesignation = Value
		End Set
	End Property
	
	Public Property Limit() As Decimal
		Get
			Limit = mLimit
		End Get
		Set(ByVal Value As Decimal)
			mLimit = Value
		End Set
	End Property
	
	Public Property Branch() As String
		Get
			Branch = mBranch
		End Get
		Set(ByVal Value As String)
			mBranch = Value
		End Set
	End Property
	
	Public Property Status() As Single
		Get
			Status = mStatus
		End Get
		Set(ByVal Value As Single)
			mStatus = Value
		End Set
	End Property
	
	Public Property Opr() As Integer
		Get
			Opr = mOpr
		End Get
		Set(ByVal Value As Integer)
			mOpr = Value
		End Set
	End Property
	
	Public Property Spr() As Integer
		Get
			Spr = mSpr
		End Get
		Set(ByVal Value As Integer)
			mSpr = Value
		End Set
	End Property
	
	Public Property Authorised() As Single
		Get
			Authorised = mAuthorised
		End Get
		Set(ByVal Value As Single)
			mAuthorised = Value
		End Set
	End Property
	
	
	Private Sub FillProperties()
		Dim rsMain_Renamed As DataTable
        Try
            rsMain_Renamed = rsMain

            With rsMain_Renamed
                ' A DBNull numeric column maps to 0 and a DBNull text column to an empty string;
                ' IIf reads the item in both cases.
                Me.Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                Me.EmpCode = IIf(IsDBNull(.Rows(0).Item("EmpCode")), "", .Rows(0).Item("EmpCode"))
                Me.EmpName = IIf(IsDBNull(.Rows(0).Item("EmpName")), "", .Rows(0).Item("EmpName"))
                Me.Designation = IIf(IsDBNull(.Rows(0).Item("Designation")), "", .Rows(0).Item("Designation"))
                Me.Limit = IIf(IsDBNull(.Rows(0).Item("Limit")), 0, .Rows(0).Item("Limit"))
                Me.Branch = IIf(IsDBNull(.Rows(0).Item("Branch")), "", .Rows(0).Item("Branch"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Me.Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr"))
                Me.Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr"))
                Me.Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
            End With
            rsMain_Renamed = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    Private Sub FillRS()
        Dim rsMain_Renamed As DataTable
        Try
            rsMain_Renamed = rsMain

            With rsMain_Renamed
                ' Zero numbers and empty strings are stored as DBNull, the reverse of
                ' FillProperties; for example, a Limit of 0 is saved as DBNull and reads back as
                ' 0.
                .Rows(0).Item("Acno") = IIf(Me.Acno = 0, DBNull.Value, Me.Acno)
                .Rows(0).Item("EmpCode") = IIf(Me.EmpCode = "", DBNull.Value, Me.EmpCode)
                .Rows(0).Item("EmpName") = IIf(Me.EmpName = "", DBNull.Value, Me.EmpName)
                .Rows(0).Item("Designation") = IIf(Me.Designation = "", DBNull.Value, Me.Designation)
                .Rows(0).Item("Limit") = IIf(Me.Limit = 0, DBNull.Value, Me.Limit)
                .Rows(0).Item("Branch") = IIf(Me.Branch = "", DBNull.Value, Me.Branch)
                ' Both IIf branches yield the same value here, so Status, and likewise Authorised,
                ' is written even when it is 0 and is never turned into DBNull.
                .Rows(0).Item("Status") = IIf(Me.Status = 0, 0, Me.Status)
                .Rows(0).Item("Opr") = IIf(Me.Opr = 0, DBNull.Value, Me.Opr)
                .Rows(0).Item("Spr") = IIf(Me.Spr = 0, DBNull.Value, Me.Spr)
                .Rows(0).Item("Authorised") = IIf(Me.Authorised = 0, 0, Me.Authorised)
            End With
            rsMain_Renamed = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub


    Public Function GetRecord(ByRef Acno As Double, ByRef EmpCode As String) As Boolean
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
            rsMain = objData.GetRecord(Acno, EmpCode, "")
            ' When no row matches, the result stays False and the properties are left untouched.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster


            ' An insert swaps in the table that GetRecord(0, "") returns and appends a row to it.
            ' If that lookup found a row, FillProperties would overwrite the values the caller
            ' set, and FillRS would fill that row instead of the new one.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Me.GetRecord(0, "")
                Dim objRow As DataRow
                objRow = rsMain.NewRow
                rsMain.Rows.Add(objRow)
                Me.AddEdit = AcAddEditEnum.Add
            End If

            ' RecordChanges runs before FillRS so the history stores the values as loaded, not the
            ' edited properties. Authorised 2 is the value ReverseCorrectionDetails checks to
            ' restore rather than delete.
            If Me.AddEdit = AcAddEditEnum.Modify Then
                RecordChanges()
                Me.Authorised = 2
            ElseIf Me.AddEdit = AcAddEditEnum.Add Then
                Me.Authorised = 0
            End If

            FillRS()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Re-reads Rows(0) after the save, so values stored as DBNull come back as 0 or empty
            ' strings in the properties.
            FillProperties()
            objData = Nothing
            Return InsertUpdateRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Copies the ten columns of rsMain's first row into a new row of the history table. That table
    ''' comes from GetHistoryRecord(0, "", ""), and the new row is Rows(0) only if that lookup
    ''' returns no rows.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
            Dim rsMainHist As New DataTable
            rsMainHist = objData.GetHistoryRecord(0, "", "")
            Dim objRowHist As DataRow
            objRowHist = rsMainHist.NewRow
            rsMainHist.Rows.Add(objRowHist)


            With rsMain
                rsMainHist.Rows(0).Item("Acno") = .Rows(0).Item("Acno")
                rsMainHist.Rows(0).Item("EmpCode") = .Rows(0).Item("EmpCode")
                rsMainHist.Rows(0).Item("EmpName") = .Rows(0).Item("EmpName")
                rsMainHist.Rows(0).Item("Designation") = .Rows(0).Item("Designation")
                rsMainHist.Rows(0).Item("Limit") = .Rows(0).Item("Limit")
                rsMainHist.Rows(0).Item("Branch") = .Rows(0).Item("Branch")
                rsMainHist.Rows(0).Item("Status") = .Rows(0).Item("Status")
                rsMainHist.Rows(0).Item("Opr") = .Rows(0).Item("Opr")
                rsMainHist.Rows(0).Item("Spr") = .Rows(0).Item("Spr")
                rsMainHist.Rows(0).Item("Authorised") = .Rows(0).Item("Authorised")
            End With
            objData.InsertUpdateRecord(rsMainHist)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            ' Clears the public objHist field whether or not the copy succeeded.
            objHist = Nothing
        End Try
    End Sub

    Public Function ReverseCorrectionDetails() As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
        Dim intCnt As Int16
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
            Dim rsMainHist As New DataTable
            ' Loads the history rows for the current Acno and EmpCode.
            rsMainHist = objData.GetHistoryRecord(Me.Acno, Me.EmpCode, "")
            Dim objRowHist As DataRow
            If rsMainHist.Rows.Count Then
                ' Columns are copied by index, so the history table must list at least rsMain's
                ' columns in the same order; with several history rows, the last one's values
                ' remain.
                For Each objRowHist In rsMainHist.Rows
                    For intCnt = 0 To rsMain.Columns.Count - 1
                        rsMain.Rows(0).Item(intCnt) = objRowHist.Item(intCnt)
                    Next
                Next
            End If

            objData.RemoveHistroy(Me.Acno, Me.EmpCode)

            ' A pending modify (Authorised 2) is restored as authorised with Status 0, and Spr
            ' comes from the property, not the history. Any other state discards the copied values
            ' and marks the row deleted, so the save removes it.
            If Me.Authorised = 2 Then
                rsMain.Rows(0).Item("Spr") = Me.Spr
                rsMain.Rows(0).Item("Status") = 0
                rsMain.Rows(0).Item("Authorised") = 1
            Else
                rsMain.Rows(0).RejectChanges()
                rsMain.Rows(0).Delete()
            End If

            ReverseCorrectionDetails = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseCorrectionDetails", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' InstrId, incDeleted and strCon are passed to the data layer unchanged.
    ''' </summary>
    Public Function GetList(ByVal InstrId As Integer, Optional ByVal incDeleted As Boolean = False, Optional ByVal strCon As String = "") As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
        Try
            objData = New Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
            GetList = objData.GetList(InstrId, incDeleted, strCon)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves the pending change and removes its history. The result is what the data layer's
    ''' save returns. Authorised is written as the property
    ''' currently holds it.
    ''' </summary>
    Public Function AuthorisedRecord() As Boolean
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dOtherBankEmpMaster
            objData.RemoveHistroy(Me.Acno, Me.EmpCode)

            ' Status 9 rejects the row's pending edits and marks it deleted, so the save removes
            ' the record; any other Status writes the current property values through FillRS
            ' first.
            If Me.Status = 9 Then
                rsMain.Rows(0).RejectChanges()
                rsMain.Rows(0).Delete()
            Else
                FillRS()
            End If
            Dim Bool As Boolean = objData.InsertUpdateRecord(rsMain)
            Return Bool

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AuthorisedRecord", gModuleName)
        End Try
    End Function

End Class
