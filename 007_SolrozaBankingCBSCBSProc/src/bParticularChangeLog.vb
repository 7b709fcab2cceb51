' Business object for one particulars-change log record. Its fields mirror the record's columns.
' GetRecord loads them from row 0 of the table that the dParticularChangeLog data object returns.
' InsertUpdateRecord writes the fields back into row 0 of that same table and passes the table to
' the data object to be saved. The table rsMain is the state they share: the Fill helpers act only
' on its first row. Every failure is rethrown through LANVOVEXError with the method name and
' gModuleName.
Imports Solroza.Banking.CBS.CBSData
Public Class bParticularChangeLog
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bParticularChangeLog"
    ''' <summary>
    ''' Table shared by GetRecord, the Fill helpers and InsertUpdateRecord; only Rows(0) is ever
    ''' read or written.
    ''' </summary>
    Dim rsMain As DataTable
    Public ErrorStr As String
    Private mobjData As New dParticularChangeLog

    Private mvarAutoNo As Integer
    Private mvarTrnAuto As Integer
    ''' <summary>
    ''' Held as Object and converted through GetDateFromDB and GetDateForDB on each load and save.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarParticulars As String
    Private mvarNewParticulars As String
    Private mvarEntryDateTime As Object
    Private mvarEntryNode As Integer
    Private mvarEntryOperator As Integer
    Private mvarAcNo As Long

    Private ReadOnly Property objData() As dParticularChangeLog
        Get
            objData = mobjData
        End Get
    End Property

    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarAutoNo = value
        End Set
    End Property

    Public Property TrnAuto() As Integer
        Get
            TrnAuto = mvarTrnAuto
        End Get
        Set(ByVal value As Integer)
            mvarTrnAuto = value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
        End Set
    End Property

    Public Property NewParticulars() As String
        Get
            NewParticulars = mvarNewParticulars
        End Get
        Set(ByVal value As String)
            mvarNewParticulars = value
        End Set
    End Property

    Public Property EntryDateTime() As Object
        Get
            EntryDateTime = mvarEntryDateTime
        End Get
        Set(ByVal value As Object)
            mvarEntryDateTime = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property EntryOperator() As Integer
        Get
            EntryOperator = mvarEntryOperator
        End Get
        Set(ByVal value As Integer)
            mvarEntryOperator = value
        End Set
    End Property

    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Long)
            mvarAcNo = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing when no table is loaded or it has no rows, so the fields keep their previous
    ''' values.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Auto, TrnAuto and BranchCode are assigned without a null check, so a DBNull in any of them
    ''' raises an error that is wrapped and rethrown. EntryNode, EntryOperator and AcNo map DBNull
    ''' to 0. The two particulars columns go through ToString, which turns DBNull into an empty
    ''' string.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            mvarAutoNo = dr("Auto")
            mvarTrnAuto = dr("TrnAuto")
            mvarTrnDate = GetDateFromDB(dr("TrnDate"))
            mvarBranchCode = dr("BranchCode")
            mvarParticulars = dr("Particulars").ToString
            mvarNewParticulars = dr("NewParticulars").ToString
            mvarEntryDateTime = GetDateFromDB(dr("EntryDateTime"))
            If dr.IsNull("EntryNode") Then
                mvarEntryNode = 0
            Else
                mvarEntryNode = dr("EntryNode")
            End If
            If dr.IsNull("EntryOperator") Then
                mvarEntryOperator = 0
            Else
                mvarEntryOperator = dr("EntryOperator")
            End If
            If dr.IsNull("AcNo") Then
                mvarAcNo = 0
            Else
                mvarAcNo = dr("AcNo")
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

    ''' <summary>
    ''' Writes every column except Auto, which is left for the data layer; InsertUpdateRecord reads
    ''' it back after saving.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            dr("TrnAuto") = mvarTrnAuto
            dr("TrnDate") = GetDateForDB(mvarTrnDate)
            dr("BranchCode") = mvarBranchCode
            dr("Particulars") = mvarParticulars
            dr("NewParticulars") = mvarNewParticulars
            dr("EntryDateTime") = GetDateForDB(mvarEntryDateTime)
            dr("EntryNode") = mvarEntryNode
            dr("EntryOperator") = mvarEntryOperator
            dr("AcNo") = mvarAcNo
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False and sets ErrorStr to the Trn0551 message when the data layer returns nothing
    ''' or an empty table. Otherwise it loads row 0 into the fields and returns True.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        GetRecord = False
        Try
            rsMain = objData.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Exit Function
            End If
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            ' Lets an update run even if nothing was loaded, though FillRs then finds no row to
            ' fill.
            If IsNothing(rsMain) Then rsMain = New DataTable
            ' For an insert, the lookup on key 0 replaces rsMain with the data layer's table, and
            ' a blank row is appended. When that lookup returns an empty table, the new row is
            ' Rows(0), which is the row FillRs fills.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()
            ' Returns whatever the data layer's save reports.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Copies back the Auto value that row 0 holds after the save, so AutoNo reflects the
            ' saved record's key.
            mvarAutoNo = rsMain.Rows(0)("Auto")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
