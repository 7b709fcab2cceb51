' Maps one row of a card log transaction header table to typed properties and back. GetRecord asks
' the lazily created dCardLogTrnHeaderFile for a row by AutoNo, keeps the returned DataTable in
' rsMain, and copies row 0 into the mvar fields. InsertUpdateRecord copies the fields back into
' row 0 and hands the whole table to the data object. rsMain is the state these calls share, so an
' update acts on the row the last GetRecord loaded. Exceptions in the fill and record methods are
' rethrown through LANVOVEXError, tagged with the method name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bCardLogTrnHeaderFile
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with each rethrown error so the wrapped exception names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCardLogTrnHeaderFile"
    ''' <summary>
    ''' Holds the table from the last GetRecord, or the table set up for an insert; only its first
    ''' row is ever read or written here.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Only GetRecord sets this, to "Record not found" when no row comes back, and nothing clears
    ''' it. It therefore says something only right after a False result.
    ''' </summary>
    Public ErrorStr As String
    Private __objDB As dCardLogTrnHeaderFile
    ''' <summary>
    ''' Creates the data object on first use and reuses it for the life of this instance.
    ''' </summary>
    Private ReadOnly Property objDB As dCardLogTrnHeaderFile
        Get
            If IsNothing(__objDB) Then
                __objDB = New dCardLogTrnHeaderFile
            End If
            Return __objDB
        End Get
    End Property
    Private mvarAutoNo As Integer
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property
    Private mvarFile_Label As String
    Public Property File_Label() As String
        Get
            File_Label = mvarFile_Label
        End Get
        Set(ByVal Value As String)
            mvarFile_Label = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object and carried through GetDateFromDB and GetDateForDB, so this column is read and
    ''' written with the same helpers as a date.
    ''' </summary>
    Private mvarFile_ID As Object
    Public Property File_ID() As Object
        Get
            File_ID = mvarFile_ID
        End Get
        Set(ByVal Value As Object)
            mvarFile_ID = Value
        End Set
    End Property
    Private mvarNumberOfTrns As Long
    Public Property NumberOfTrns() As Long
        Get
            NumberOfTrns = mvarNumberOfTrns
        End Get
        Set(ByVal Value As Long)
            mvarNumberOfTrns = Value
        End Set
    End Property
    Private mvarTotalAmount As Decimal
    Public Property TotalAmount() As Decimal
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalAmount = Value
        End Set
    End Property
    Private mvarTotalAmountReversed As Decimal
    Public Property TotalAmountReversed() As Decimal
        Get
            TotalAmountReversed = mvarTotalAmountReversed
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalAmountReversed = Value
        End Set
    End Property
    ''' <summary>
    ''' Exits quietly when there is no table or no row, leaving the properties as they were.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' AutoNo has no DBNull check, so a null AutoNo makes CInt throw, and the error
            ' surfaces through the catch below.
            mvarAutoNo = CInt(dr.Item("AutoNo"))
            mvarFile_Label = dr.Item("File_Label").ToString
            mvarFile_ID = GetDateFromDB(dr.Item("File_ID"))
            ' Null counts and totals read as 0, so a missing total and a zero total look the same
            ' to callers.
            If dr.IsNull("NumberOfTrns") Then
                mvarNumberOfTrns = 0
            Else
                mvarNumberOfTrns = CLng(dr.Item("NumberOfTrns"))
            End If
            If dr.IsNull("TotalAmount") Then
                mvarTotalAmount = 0
            Else
                mvarTotalAmount = CDec(dr.Item("TotalAmount"))
            End If
            If dr.IsNull("TotalAmountReversed") Then
                mvarTotalAmountReversed = 0
            Else
                mvarTotalAmountReversed = CDec(dr.Item("TotalAmountReversed"))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' Every field, AutoNo included, is written as a plain value with no DBNull case. A
            ' total that was null in the table and read as 0 therefore goes back as 0.
            dr.Item("AutoNo") = CInt(mvarAutoNo)
            dr.Item("File_Label") = mvarFile_Label
            dr.Item("File_ID") = GetDateForDB(mvarFile_ID)
            dr.Item("NumberOfTrns") = CLng(mvarNumberOfTrns)
            dr.Item("TotalAmount") = CDec(mvarTotalAmount)
            dr.Item("TotalAmountReversed") = CDec(mvarTotalAmountReversed)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Try
            rsMain = objDB.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the data object's own result; the properties are refreshed only when that result is
    ''' True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' A new DataTable has no columns. In update mode without a prior GetRecord, FillRs
            ' then finds no row and writes nothing.
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' The Boolean result is ignored; the call is made for the table it leaves in
                ' rsMain, whose columns NewRow copies. When that lookup returns no rows, the
                ' appended row is Rows(0), the row FillRs fills.
                Call GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            Call FillRs()
            InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
            ' Reloading from row 0 makes the properties show what the row holds after the data
            ' object has processed it.
            If InsertUpdateRecord = True Then
                Call FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
End Class
