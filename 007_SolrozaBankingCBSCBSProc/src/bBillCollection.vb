' Holds one bill collection record in memory and moves it between a data layer object and typed
' properties. GetRecord or GetRecordByDailyAuto loads a DataTable into rsMain and copies its first
' row into the properties, turning database nulls into 0, an empty string or the zero date.
' Callers then change properties and call InsertUpdateRecord, which copies them back into that
' same row, turning those defaults into nulls, and hands the table to dBillCollection to save. The
' remaining public functions create a fresh dBillCollection per call and pass their arguments
' straight through for file checks, batch ids and supervisor authorisation or rejection. Option
' Strict Off lets the Object results of IIf be assigned to typed properties with implicit
' conversion.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Each method wraps its work in Try and rethrows any exception through LANVOVEXError, tagged with
''' a method name and gModuleName, so callers receive that wrapped error rather than the raw one.
''' </summary>
Public Class bBillCollection
    Inherits BusinessCommon
    '*****************************************************
    'Module: bBillCollection(BillCollection)
    'Type: Class Module
    'Date: 30-May-2007
    '*****************************************************

    '*****************************************************
    'Description : In this class module there are 2 skeleton functions each for select,
    'render selected records to the recordset
    'insert & update records in the main table.This module is a template for
    'any table
    '*****************************************************
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBillCollection" 'Module name for VSTLErrMsg

    ''' <summary>
    ''' Set by GetRecord, GetRecordByDailyAuto or the insert branch of InsertUpdateRecord. Only
    ''' Rows(0) is ever read or written. It stays Nothing until one of those runs, which
    ''' InsertUpdateRecord checks to choose the insert path.
    ''' </summary>
    Private rsMain As DataTable 'Main recordset

    ' property variables (instance variables)
	Private mvarAuto As Integer
	''' <summary>
	''' With mvarAuto above, these fields back the public properties one to one. Their zero values
	''' (0, empty string, the zero date) stand for a missing column value, because FillRs writes
	''' NULL for them and FillProperties produces them from NULL. So a genuine 0 amount, status or
	''' authorised flag is saved as NULL and reads back as 0.
	''' </summary>
	Private mvarFileName As String
	Private mvarBatchID As Integer
	Private mvarBillRefNo As String
	Private mvarCustNo As Integer
	Private mvarCustName As String
	Private mvarUtilityCode As Short
	Private mvarEntryDate As Date
	Private mvarPeriodFrom As Date
	Private mvarPeriodTo As Date
	Private mvarAmount As Decimal
	Private mvarPaymentDueDate As Date
	Private mvarOperator As Integer
	Private mvarSupervisor As Integer
	Private mvarAuthorised As Short
	Private mvarAuthoriseTime As Date
	Private mvarPaymentOpr As Integer
	Private mvarPaymentDate As Date
	Private mvarDailyTrnAuto As Integer
	Private mvarStatus As Short
	
	
	''' <summary>
	''' Maps to the table column named Auto, the key that GetRecord takes. FillRs never writes it,
	''' so the key in rsMain is whatever the loaded or newly added row already holds.
	''' </summary>
	Public Property Auto_Renamed() As Integer
		Get
			
			Auto_Renamed = mvarAuto
			
		End Get
		Set(ByVal Value As Integer)
			
			mvarAuto = Value
			
		End Set
	End Property
	
	
	Public Property FileName() As String
		Get
			
			FileName = mvarFileName
			
		End Get
		Set(ByVal Value As String)
			
			mvarFileName = Value
			
		End Set
	End Property
	
	
	Public Property BatchID() As Integer
		Get
			
			BatchID = mvarBatchID
			
		End Get
		Set(ByVal Value As Integer)
			
			mvarBatchID = Value
			
		End Set
	End Property
	
	
	Public Property BillRefNo() As String
		Get
			
			BillRefNo = mvarBillRefNo
			
		End Get
		Set(ByVal Value As String)
			
			mvarBillRefNo = Value
			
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
	
	
	Public Property CustName() As String
		Get
			
			CustName = mvarCustName
			
		End Get
		Set(ByVal Value As String)
			
			mvarCustName = Value
			
		End Set
	End Property
	
	
	Public Property UtilityCode() As Short
		Get
			
			UtilityCode = mvarUtilityCode
			
		End Get
		Set(ByVal Value As Short)
			
			mvarUtilityCode = Value
			
		End Set
	End Property
	
	
	Public Property EntryDate() As Date
		Get
			
			EntryDate = mvarEntryDate
			
		End Get
		Set(ByVal Value As Date)
			
			mvarEntryDate = Value
			
		End Set
	End Property
	
	
	Public Property PeriodFrom() As Date
		Get
			
			PeriodFrom = mvarPeriodFrom
			
		End Get
		Set(ByVal Value As Date)
			
			mvarPeriodFrom = Value
			
		End Set
	End Property
	
	
	Public Property PeriodTo() As Date
		Get
			
			PeriodTo = mvarPeriodTo
			
		End Get
		Set(ByVal Value As Date)
			
			mvarPeriodTo = Value
			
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
	
	
	Public Property PaymentDueDate() As Date
		Get
			
			PaymentDueDate = mvarPaymentDueDate
			
		End Get
		Set(ByVal Value As Date)
			
			mvarPaymentDueDate = Value
			
		End Set
	End Property
	
	
	''' <summary>
	''' Maps to the column named Operator in FillProperties and FillRs.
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
	
	
	Public Property AuthoriseTime() As Date
		Get
			
			AuthoriseTime = mvarAuthoriseTime
			
		End Get
		Set(ByVal Value As Date)
			
			mvarAuthoriseTime = Value
			
		End Set
	End Property
	
	
	Public Property PaymentOpr() As Integer
		Get
			
			PaymentOpr = mvarPaymentOpr
			
		End Get
		Set(ByVal Value As Integer)
			
			mvarPaymentOpr = Value
			
		End Set
	End Property
	
	
	Public Property PaymentDate() As Date
		Get
			
			PaymentDate = mvarPaymentDate
			
		End Get
		Set(ByVal Value As Date)
			
			mvarPaymentDate = Value
			
		End Set
	End Property
	
	
	Public Property DailyTrnAuto() As Integer
		Get
			
			DailyTrnAuto = mvarDailyTrnAuto
			
		End Get
		Set(ByVal Value As Integer)
			
			mvarDailyTrnAuto = Value
			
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
	

    '*****************************************************
    'Objective: Render current recordset's first row values to Properties
    'Called By: Class Module methods
    '*****************************************************
    Private Sub FillProperties()
        Try

            ' Callers reach this only after checking Rows.Count <> 0; on an empty table Rows(0)
            ' throws and the error is rethrown through LANVOVEXError. IIf evaluates both branches,
            ' so each column is read even when it is DBNull, and only the chosen value is
            ' converted; a NULL Amount becomes 0, a NULL CustName becomes "".
            With rsMain
                'To replace null values with default values
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                FileName = IIf(IsDBNull(.Rows(0)("FileName")), "", .Rows(0)("FileName"))
                BatchID = IIf(IsDBNull(.Rows(0)("BatchID")), 0, .Rows(0)("BatchID"))
                BillRefNo = IIf(IsDBNull(.Rows(0)("BillRefNo")), "", .Rows(0)("BillRefNo"))
                CustNo = IIf(IsDBNull(.Rows(0)("CustNo")), 0, .Rows(0)("CustNo"))
                CustName = IIf(IsDBNull(.Rows(0)("CustName")), "", .Rows(0)("CustName"))
                UtilityCode = IIf(IsDBNull(.Rows(0)("UtilityCode")), 0, .Rows(0)("UtilityCode"))
                ' The #12:00:00 AM# literal is the zero Date value, the same as Nothing for Date,
                ' so a date property that was never set compares equal to it in FillRs.
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), #12:00:00 AM#, .Rows(0)("EntryDate"))
                PeriodFrom = IIf(IsDBNull(.Rows(0)("PeriodFrom")), #12:00:00 AM#, .Rows(0)("PeriodFrom"))
                PeriodTo = IIf(IsDBNull(.Rows(0)("PeriodTo")), #12:00:00 AM#, .Rows(0)("PeriodTo"))
                Amount = IIf(IsDBNull(.Rows(0)("Amount")), 0, .Rows(0)("Amount"))
                PaymentDueDate = IIf(IsDBNull(.Rows(0)("PaymentDueDate")), #12:00:00 AM#, .Rows(0)("PaymentDueDate"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                AuthoriseTime = IIf(IsDBNull(.Rows(0)("AuthoriseTime")), #12:00:00 AM#, .Rows(0)("AuthoriseTime"))
                PaymentOpr = IIf(IsDBNull(.Rows(0)("PaymentOpr")), 0, .Rows(0)("PaymentOpr"))
                PaymentDate = IIf(IsDBNull(.Rows(0)("PaymentDate")), #12:00:00 AM#, .Rows(0)("PaymentDate"))
                DailyTrnAuto = IIf(IsDBNull(.Rows(0)("DailyTrnAuto")), 0, .Rows(0)("DailyTrnAuto"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    '*****************************************************
    'Objective: Put the properties values to the recordset's first row
    'Called By: Class Module methods
    '*****************************************************
    Private Sub FillRs()
        Try

            ' Writes every column except Auto into the first row, mapping each default back to
            ' DBNull, the inverse of FillProperties; for example Amount = 0 stores NULL and
            ' CustName = "" stores NULL. The row must already exist, so this runs only after a
            ' load call or the insert branch has filled rsMain.
            With rsMain
                .Rows(0)("FileName") = IIf(FileName = "", DBNull.Value, FileName)
                .Rows(0)("BatchID") = IIf(BatchID = 0, DBNull.Value, BatchID)
                .Rows(0)("BillRefNo") = IIf(BillRefNo = "", DBNull.Value, BillRefNo)
                .Rows(0)("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)
                .Rows(0)("CustName") = IIf(CustName = "", DBNull.Value, CustName)
                .Rows(0)("UtilityCode") = IIf(UtilityCode = 0, DBNull.Value, UtilityCode)
                ' Any date equal to the zero date is saved as NULL, so on a fresh insert every
                ' date property left unset ends up NULL in the row.
                .Rows(0)("EntryDate") = IIf(EntryDate = #12:00:00 AM#, DBNull.Value, EntryDate)
                .Rows(0)("PeriodFrom") = IIf(PeriodFrom = #12:00:00 AM#, DBNull.Value, PeriodFrom)
                .Rows(0)("PeriodTo") = IIf(PeriodTo = #12:00:00 AM#, DBNull.Value, PeriodTo)
                .Rows(0)("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
                .Rows(0)("PaymentDueDate") = IIf(PaymentDueDate = #12:00:00 AM#, DBNull.Value, PaymentDueDate)
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("AuthoriseTime") = IIf(AuthoriseTime = #12:00:00 AM#, DBNull.Value, AuthoriseTime)
                .Rows(0)("PaymentOpr") = IIf(PaymentOpr = 0, DBNull.Value, PaymentOpr)
                .Rows(0)("PaymentDate") = IIf(PaymentDate = #12:00:00 AM#, DBNull.Value, PaymentDate)
                .Rows(0)("DailyTrnAuto") = IIf(DailyTrnAuto = 0, DBNull.Value, DailyTrnAuto)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub

    '*****************************************************
    'Objective: Get a record from the database and render
    'Parameters: pAuto - Primary key
    'Returns: True when record is available
    'Called By: Forms
    '*****************************************************
    Public Function GetRecord(ByRef pAuto As Integer) As Boolean
        Try

            Dim obj As New dBillCollection

            ' Passes an empty string as the second argument to the data layer. rsMain is replaced
            ' even when no row comes back; the result then stays False and the properties keep
            ' their earlier values.
            rsMain = obj.GetRecord(pAuto, "")

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    '***************************************************************
    'Objective: handle insert & update operations for the properties
    'Parameters: Update mode
    'Returns: True if successfully done
    'Called By: Forms
    '***************************************************************
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim obj As dBillCollection
        Try

            obj = New dBillCollection

            ' Or does not short-circuit, but both operands are simple tests here. The insert
            ' branch runs for an explicit insert, or for any mode when nothing has been loaded
            ' yet, so an update with no prior load also builds a new row.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                'Because we need only a single rows
                'Suitable to Master record
                rsMain = New DataTable
                ' Loads the table for key 0 to obtain the column layout from the data layer.
                ' FillRs writes to Rows(0), so this step relies on the lookup for key 0 returning
                ' an empty table; the row added next is then the first and only row.
                GetRecord(CShort(0))

                Dim dtr As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dtr)
            End If

            ' In update mode this overwrites the row loaded earlier, so the expected order is a
            ' load call, property changes, then InsertUpdateRecord with the update mode.
            FillRs()

            ' The success flag comes straight from dBillCollection.InsertUpdateRecord, which
            ' receives the whole table; what it does with the row is decided there, not here.
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)

            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    '****************************************************************************'
   '  Objective 		    'To check if the Physical file had already been processed
   '  Input Parameter 	: pFileName -- Name of the LTR path + file name
   '  Output Parameter 	: Returns true or false
   '  Date			    : 02-Nov-2007									'
   '***************************************************************************'
    Public Function CheckFileStatus(ByVal pFileName As String) As Boolean
        Dim obj As dBillCollection
        Try
            obj = New dBillCollection
            ' Delegates entirely to the data layer with the file name unchanged. A new
            ' dBillCollection is created per call, so no state is shared with rsMain or the
            ' properties.
            Return obj.CheckFileStatus(pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckFileStatus", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    '****************************************************************
    'Objective: Retrurns Unauthorised records for a specific terminal
    'Parameters: pSpr - Supervisor
    'Returns: Datatable of unauthorised
    'Called By: Forms
    '****************************************************************
    Public Function GetRSUnAutho(ByVal pSpr As Short, Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing) As DataTable
        Dim obj As dBillCollection
        Try
            obj = New dBillCollection
            ' The optional dates default to the zero Date when omitted and are forwarded
            ' unchanged, so how an omitted range is treated is decided by
            ' dBillCollection.GetRSUnAutho.
            Return obj.GetRSUnAutho(pSpr, pStDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAutho", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    '****************************************************************
    'Objective: Authorised unauthorised records for a specific terminal
    'Parameters: pSpr - Supervisor
    'Returns: True if successfully completed
    'Called By: Forms
    '****************************************************************
    Public Function UpdateUnAutho(ByVal pSpr As Short, ByVal pWorkingDate As Date, Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing) As Boolean
        Dim obj As dBillCollection
        Try
            obj = New dBillCollection
            ' pWorkingDate is forwarded along with the supervisor and optional range. The returned
            ' flag is the data layer's result, and rsMain and the properties are not touched.
            Return obj.UpdateUnAutho(pSpr, pWorkingDate, pStDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRSUnAutho", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    '****************************************************************
    'Objective: Reject all unauthorised trans by a particular supervisor
    'Parameters: Supervisor
    'Returns: True if successfully completed
    'Called By: Forms
    '****************************************************************
    Public Function RejectRecords(ByVal pSpr As Short, ByVal pWorkingDate As Date, Optional ByVal pStDate As Date = Nothing, Optional ByVal pEndDate As Date = Nothing) As Boolean
        Dim obj As dBillCollection
        Try
            obj = New dBillCollection
            ' Takes the same arguments as UpdateUnAutho and likewise returns the data layer's
            ' result unchanged, but calls its reject operation instead.
            Return obj.RejectRecords(pSpr, pWorkingDate, pStDate, pEndDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecords", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    '****************************************************************
    'Objective: Increment the id and return the new value
    'Parameters: Nil
    'Returns: batchid
    'Called By: Forms
    '****************************************************************
    Public Function GetNextBatchId() As Integer
        Dim obj As dBillCollection
        Try

            obj = New dBillCollection
            ' The new id comes from dBillCollection. Nothing is cached here, so each call asks the
            ' data layer again.
            Return obj.GetNextBatchId

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextBatchId", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    '****************************************************************
    'Objective: retrieves details by daily trans property
    'Parameters: DailyAuto
    'Returns: True if record found
    'Called By: Forms
    '****************************************************************
    Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal vTrnDate As Date) As Boolean
        Dim obj As dBillCollection
        Try

            obj = New dBillCollection

            ' Loads by daily transaction number and transaction date instead of the key. Like
            ' GetRecord it replaces rsMain even on no match, and a match makes that row the one a
            ' later InsertUpdateRecord update writes back.
            rsMain = obj.GetRecordByDailyAuto(pDailyAuto, vTrnDate)

            If rsMain.Rows.Count <> 0 Then
                ' If several rows match, only the first is copied to the properties.
                FillProperties()
                GetRecordByDailyAuto = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
End Class
