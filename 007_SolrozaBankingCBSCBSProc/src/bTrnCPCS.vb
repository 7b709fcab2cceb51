' Loads one CPCS transaction record through dTrnCPCS into plain properties and writes those
' properties back for insert or update. GetRecord keeps the fetched DataTable in rsMain, and
' FillProperties copies its first row into the fields. InsertUpdateRecord reverses this: FillRs
' writes the fields into that same first row, then the whole table goes to the data class. Because
' rsMain is shared, an update must follow a successful GetRecord so that row 0 is the record being
' changed. A lookup that finds nothing sets ErrorStr, and other errors are rethrown through
' LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bTrnCPCS
	Inherits BusinessCommon
	Implements IDisposable
	
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnCPCS"
	Private disposed As Boolean = False

    ''' <summary>
    ''' Holds the table from the most recent lookup; row 0 is the record every Fill method reads or
    ''' writes.
    ''' </summary>
    Private rsMain As DataTable
	''' <summary>
	''' Receives the Trn0551 business message when a lookup finds nothing; nothing in this class
	''' clears it.
	''' </summary>
	Public ErrorStr As String
	
	Private ReadOnly Property objData() As dTrnCPCS
		Get
			objData = mvarData
		End Get
	End Property
	
	'local variable(s) to hold property value(s)
    Private mvarData As dTrnCPCS
	
	Private mvarAutoNo As Integer 'local copy
	Private mvarCPCSAuto As Integer 'local copy
	Private mvarDailyAuto As Integer 'local copy
	Private mvarBranchCode As Integer 'local copy
	Private mvarTrnDate As Object 'local copy
	''' <summary>
	''' Created empty in New, exposed only through CPCSBills and dropped in Dispose.
	''' </summary>
	Private mvarCPCSBills As bCPCSBills
	
	Public ReadOnly Property CPCSBills() As bCPCSBills
		Get
			CPCSBills = mvarCPCSBills
		End Get
	End Property
	
	Public Property AutoNo() As Integer
		Get
			AutoNo = mvarAutoNo
		End Get
		Set(ByVal Value As Integer)
			mvarAutoNo = Value
		End Set
	End Property
	
	Public Property CPCSAuto() As Integer
		Get
			CPCSAuto = mvarCPCSAuto
		End Get
		Set(ByVal Value As Integer)
			mvarCPCSAuto = Value
		End Set
	End Property
	
	Public Property DailyAuto() As Integer
		Get
			DailyAuto = mvarDailyAuto
		End Get
		Set(ByVal Value As Integer)
			mvarDailyAuto = Value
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
	
	Public Property TrnDate() As Object
		Get
			TrnDate = mvarTrnDate
		End Get
		Set(ByVal Value As Object)
			mvarTrnDate = Value
		End Set
	End Property
	
	Public Sub New()
        mvarData = New dTrnCPCS
		mvarCPCSBills = New bCPCSBills
	End Sub
	
	Private Sub FillProperties()
		'****Fills Properties from First Row of Rs
		
		Try
			' Both guards make the call do nothing when no table or no row is loaded, so the
			' fields keep their previous values.
			If IsNothing(rsMain) = True Then Exit Sub 
			If rsMain.Rows.Count = 0 Then Exit Sub
			FillProperties(rsMain.Rows(0))
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
		
	End Sub
	
	Private Sub FillProperties(ByVal dr As DataRow)
		'****Fills Properties of Progs from dr
		
		Try
			If IsNothing(dr) = True Then Exit Sub
			'****Fill whatever properties you need
			
			mvarAutoNo = dr.Item("Auto")
			mvarCPCSAuto = dr.Item("CPCSAuto")
			mvarDailyAuto = dr.Item("DailyAuto")
			mvarBranchCode = dr.Item("BranchCode")
			mvarTrnDate = GetDateFromDB(dr.Item("TrnDate"))
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillProperties", gModuleName)
		End Try
		
	End Sub
	
	Private Sub FillRs()
		'****Fills Rs from First Row of rs
		
		Try
			If IsNothing(rsMain) = True Then Exit Sub
			If rsMain.Rows.Count = 0 Then Exit Sub
			FillRs(rsMain.Rows(0))
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
		
	End Sub
	
	Private Sub FillRs(ByVal dr As DataRow)
		'****Fills Rs from dr
		
		Try
			If IsNothing(dr) = True Then Exit Sub
			'****Fill whatever properties you need
			
			dr.Item("CPCSAuto") = mvarCPCSAuto
			dr.Item("DailyAuto") = mvarDailyAuto
			dr.Item("BranchCode") = mvarBranchCode
			dr.Item("TrnDate") = GetDateForDB(mvarTrnDate)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "FillRs", gModuleName)
		End Try
		
	End Sub
	
    Public Function GetRecord(ByVal pAutoNo As Long) As Boolean
        Try
            GetRecord = False
            rsMain = objData.GetRecord(pAutoNo)
            ' A Nothing or empty table returns False and skips FillProperties, leaving the
            ' properties as they were.
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetRecord(ByVal pDailyAuto As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Date) As Boolean
        Try
            GetRecord = False
            ' Same flow as the Auto lookup, but the record is matched by daily number, branch and
            ' date.
            rsMain = objData.GetRecord(pDailyAuto, pBranchCode, pTrnDate)
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If

            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
	
	Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
		'****Calls Data Class Class Method To Write the Data In Db
		
		Try
			' On Insert, GetRecord(0L) replaces rsMain with the data class result for key 0, and a
			' blank row is then appended. If that result is empty, the new row becomes row 0 for
			' FillRs to fill, and ErrorStr still picks up Trn0551. On update, a bare new DataTable
			' has no rows, so FillRs writes nothing.
			If IsNothing(rsMain) = True Then rsMain = New DataTable
			If UpdateMode = DataUpdateEnum.Insert Then
				GetRecord(0L)
				rsMain.Rows.Add(rsMain.NewRow)
			End If
			FillRs()
			
			' Return Values from dataclass function
			InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
			
		Catch ex As Exception
			Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
		Finally
		End Try
		
	End Function
	
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True) 'Release managed and unmanaged resources
		GC.SuppressFinalize(Me)
	End Sub
	
	Private Overloads Sub Dispose(ByVal disposing As Boolean)
		'IMPORTANT: Must be called from Sub Dispose() above
		If Not disposed Then
			disposed = True
			
			mvarData = Nothing
			mvarCPCSBills = Nothing
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
		End If
	End Sub
End Class
