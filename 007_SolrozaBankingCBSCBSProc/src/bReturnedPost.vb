' Manages one returned-post record through entry, supervisor approval, reversal request and
' reversal approval, with each step being a load, a change to properties and a save. GetRecord
' fills rsMain from dReturnedPost and copies row 0 into the properties. The workflow methods then
' edit those properties and call InsertUpdateRecord, which writes them back into row 0 with FillRs
' and sends the table to the data layer. rsMain and dr are shared state, so a record must be
' loaded with GetRecord before an update. The list methods only forward branch and supervisor
' numbers to dReturnedPost and return its tables.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass


'VSTLGenIgnore
''' <summary>
''' Returned post record for one account. An operator enters it, a supervisor passes or rejects it,
''' and the same steps repeat for a reversal.
''' </summary>
Public Class bReturnedPost
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bReturnedPost"
    Dim mvarAuto As Integer ' Auto-increment 
    Dim mvarBranchCode As Integer 'Branch Code
    Dim mvarAcno As Double ' Account Number
    ''' <summary>
    ''' Date fields are Object so they can carry DBNull when the column is empty; FillProperties
    ''' stores DBNull there rather than a default date.
    ''' </summary>
    Dim mvarPostDate As Object
    Dim mvarReturnedDate As Object
    Dim mvarReturnReason As String 'Return std
    Dim mvarReturnEntryOpr As Integer ' operator no
    Dim mvarReturnEntrySpr As Integer 'supervisor
    Dim mvarReturnAuthorised As Short 'authorised=1
    Dim mvarReturnAuthoDate As Object
    Dim mvarStatus As Short 'status= active 1,reversal 9
    Dim mvarReversalRemarks As String 'Remarks
    Dim mvarReverseEntryOpr As Integer 'Reversed by
    Dim mvarReverseEntrySpr As Integer 'Revers Spr
    Dim mvarReverseEntryDate As Object
    Dim mvarReverseAuthoDate As Object
    Dim mvarReverseAuthorised As Short
    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property PostDate() As Object
        Get
            Return mvarPostDate
        End Get
        Set(ByVal Value As Object)
            mvarPostDate = Value
        End Set
    End Property

    Public Property ReturnedDate() As Object
        Get
            Return mvarReturnedDate
        End Get
        Set(ByVal Value As Object)
            mvarReturnedDate = Value
        End Set
    End Property

    Public Property ReturnReason() As String
        Get
            Return mvarReturnReason
        End Get
        Set(ByVal Value As String)
            mvarReturnReason = Value
        End Set
    End Property

    Public Property ReturnEntryOpr() As Integer
        Get
            Return mvarReturnEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarReturnEntryOpr = Value
        End Set
    End Property

    Public Property ReturnEntrySpr() As Integer
        Get
            Return mvarReturnEntrySpr
        End Get
        Set(ByVal Value As Integer)
            mvarReturnEntrySpr = Value
        End Set
    End Property

    Public Property ReturnAuthorised() As Short
        Get
            Return mvarReturnAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarReturnAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property ReversalRemarks() As String
        Get
            Return mvarReversalRemarks
        End Get
        Set(ByVal Value As String)
            mvarReversalRemarks = Value
        End Set
    End Property

    Public Property ReverseEntryOpr() As Integer
        Get
            Return mvarReverseEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarReverseEntryOpr = Value
        End Set
    End Property

    Public Property ReverseEntrySpr() As Integer
        Get
            Return mvarReverseEntrySpr
        End Get
        Set(ByVal Value As Integer)
            mvarReverseEntrySpr = Value
        End Set
    End Property


    Public Property ReverseAuthorised() As Short
        Get
            Return mvarReverseAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarReverseAuthorised = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property ReturnAuthoDate() As Object
        Get
            Return mvarReturnAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarReturnAuthoDate = Value
        End Set
    End Property

    Public Property ReverseEntryDate() As Object
        Get
            Return mvarReverseEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarReverseEntryDate = Value
        End Set
    End Property


    Public Property ReverseAuthoDate() As Object
        Get
            Return mvarReverseAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarReverseAuthoDate = Value
        End Set
    End Property

    ''' <summary>
    ''' rsMain holds the loaded table and dr the row last touched; the load and save methods
    ''' overwrite both, so an instance works on one record at a time.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Private Sub FillProperties()
        Try
            ' Numbers fall back to 0 and text to an empty string when null; FillRs turns those
            ' back into DBNull for Acno and the operator, supervisor and text columns, so those
            ' stay null through a load and save. Auto is read here but FillRs never writes it.
            dr = rsMain.Rows(0)
            Auto = IIf(IsDBNull((dr("Auto"))) = True, 0, dr("Auto"))
            Acno = IIf(IsDBNull((dr("Acno"))) = True, 0, dr("Acno"))
            BranchCode = IIf(IsDBNull((dr("BranchCode"))) = True, 0, dr("BranchCode"))
            PostDate = IIf(IsDBNull((dr("PostDate"))) = True, DBNull.Value, dr("PostDate"))
            ReturnedDate = IIf(IsDBNull((dr("ReturnedDate"))) = True, DBNull.Value, dr("ReturnedDate"))
            ' ReturnAuthoDate and the two reverse dates are copied as they are, so they may hold
            ' DBNull too.
            ReturnAuthoDate = dr("ReturnAuthoDate")
            ReturnReason = IIf(IsDBNull((dr("ReturnReason"))) = True, "", dr("ReturnReason"))
            ReturnEntryOpr = IIf(IsDBNull((dr("ReturnEntryOpr"))) = True, 0, dr("ReturnEntryOpr"))
            ReturnEntrySpr = IIf(IsDBNull((dr("ReturnEntrySpr"))) = True, 0, dr("ReturnEntrySpr"))
            ReturnAuthorised = IIf(IsDBNull((dr("ReturnAuthorised"))) = True, 0, dr("ReturnAuthorised"))
            Status = IIf(IsDBNull((dr("Status"))) = True, 0, dr("Status"))
            ReversalRemarks = IIf(IsDBNull((dr("ReversalRemarks"))) = True, "", dr("ReversalRemarks"))
            ReverseEntryOpr = IIf(IsDBNull((dr("ReverseEntryOpr"))) = True, 0, dr("ReverseEntryOpr"))
            ReverseEntrySpr = IIf(IsDBNull((dr("ReverseEntrySpr"))) = True, 0, dr("ReverseEntrySpr"))
            ReverseEntryDate = dr("ReverseEntryDate")
            ReverseAuthoDate = dr("ReverseAuthoDate")
            ReverseAuthorised = IIf(IsDBNull((dr("ReverseAuthorised"))) = True, 0, dr("ReverseAuthorised"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            ' Writes into row 0, not into any row just added, so an insert relies on the table
            ' having been empty when the new row was added.
            dr = rsMain.Rows(0)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno) 'No Null values
            ' BranchCode, the two authorised flags and Status are written even when 0, so a null
            ' flag column becomes 0 after a load and save.
            dr("BranchCode") = BranchCode
            ' Each date goes through IsDateNull and is stored as DBNull when it reports the value
            ' empty.
            dr("PostDate") = IIf(IsDateNull(PostDate) = True, DBNull.Value, PostDate)
            dr("ReturnedDate") = IIf(IsDateNull(ReturnedDate) = True, DBNull.Value, ReturnedDate)
            dr("ReturnAuthoDate") = IIf(IsDateNull(ReturnAuthoDate) = True, DBNull.Value, ReturnAuthoDate)
            dr("ReturnReason") = IIf(ReturnReason = "", DBNull.Value, ReturnReason)
            dr("ReturnEntryOpr") = IIf(ReturnEntryOpr = 0, DBNull.Value, ReturnEntryOpr)
            dr("ReturnEntrySpr") = IIf(ReturnEntrySpr = 0, DBNull.Value, ReturnEntrySpr)
            dr("ReturnAuthorised") = ReturnAuthorised
            dr("Status") = Status
            dr("ReversalRemarks") = IIf(ReversalRemarks = "", DBNull.Value, ReversalRemarks)
            dr("ReverseEntryOpr") = IIf(ReverseEntryOpr = 0, DBNull.Value, ReverseEntryOpr)
            dr("ReverseEntrySpr") = IIf(ReverseEntrySpr = 0, DBNull.Value, ReverseEntrySpr)
            dr("ReverseEntryDate") = IIf(IsDateNull(ReverseEntryDate) = True, DBNull.Value, ReverseEntryDate)
            dr("ReverseAuthoDate") = IIf(IsDateNull(ReverseAuthoDate) = True, DBNull.Value, ReverseAuthoDate)
            dr("ReverseAuthorised") = ReverseAuthorised
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row; otherwise the function
    ''' ends without a Return and yields False, leaving the properties from any earlier load.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim objdData As dReturnedPost
        Try
            objdData = New dReturnedPost
            ' A fresh data object is made per call, and rsMain is replaced even when no row is
            ' found.
            rsMain = objdData.GetRecord(pAutoNo, Nothing)
            If rsMain.Rows.Count <> 0 Then FillProperties() : Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim objdData As New dReturnedPost
            ' Mode 1, or any call with no table loaded, fetches record 0 to get a table to work
            ' on.
            If rsMain Is Nothing Or UpdateMode = 1 Then GetRecord(0)
            ' An update edits the row already loaded, so callers must call GetRecord first, as
            ' every workflow method here does.
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            FillRs()
            ' The save result is passed straight back; nothing in this object is refreshed from
            ' the table afterwards.
            Dim Ret As Boolean = objdData.InsertUpdateRecord(rsMain)
            objdData = Nothing
            If Ret Then
            End If
            Return Ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the branch and optional supervisor number unchanged; a pSpr of 0 is passed through
    ''' as 0, and its meaning is left to the data layer.
    ''' </summary>
    Public Function GetListForReverseEntries(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim ret As DataTable
        Dim objReturnPost As New dReturnedPost
        Try
            ret = objReturnPost.GetListForReverseEntries(pBranchId, pSpr)
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReverseEntries", gModuleName)
        Finally
            objReturnPost = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same forwarding pattern as GetListForReverseEntries, using the data layer's list for
    ''' return-post authorisation.
    ''' </summary>
    Public Function GetListToAuthoriseReturnPost(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim ret As DataTable
        Dim objReturnPost As dReturnedPost
        Try
            objReturnPost = New dReturnedPost
            ret = objReturnPost.GetListToAuthoriseReturnPost(pBranchId, pSpr)
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseReturnPost", gModuleName)
        Finally
            objReturnPost = Nothing
        End Try
    End Function

    Public Function GetListToAuthoriseReverseEntries(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim ret As DataTable
        Dim objReturnPost As New dReturnedPost
        Try
            ret = objReturnPost.GetListToAuthoriseReverseEntries(pBranchId, pSpr)
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToAuthoriseReverseEntries", gModuleName)
        Finally
            objReturnPost = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both pass and reject set ReturnAuthorised to 1 along with the supervisor and time, so the
    ''' flag marks that a supervisor acted; only reject changes Status, to 9. For example, a record
    ''' with Status 1 and ReturnAuthorised 0 passed by supervisor 42 saves as ReturnAuthorised 1,
    ''' ReturnEntrySpr 42, Status 1; rejected, it saves with Status 9. An unknown auto number
    ''' returns False with nothing saved.
    ''' </summary>
    Public Function PassRejectForReturnPost(ByVal pAutoNo As Integer, ByVal intPassRej As TransactionPassRejectEnum, ByVal pSpr As Integer) As Boolean
        Try
            If GetRecord(pAutoNo) Then
                ReturnAuthorised = 1
                ReturnEntrySpr = pSpr
                ReturnAuthoDate = Now
                If intPassRej = TransactionPassRejectEnum.Reject Then Status = 9
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForReturnPost", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Pass stamps the reversal approval. Reject blanks the remarks, date and operator, undoing
    ''' what MarkEntryAsReverse set; FillRs stores the blank text and operator 0 as nulls. Any other
    ''' enum value re-saves the record unchanged, and an unknown auto number returns False.
    ''' </summary>
    Public Function PassRejectForReversePost(ByVal pAutoNo As Integer, ByVal intPassRej As TransactionPassRejectEnum, ByVal pSpr As Integer) As Boolean
        Try
            If GetRecord(pAutoNo) Then
                If intPassRej = TransactionPassRejectEnum.Pass Then
                    ReverseAuthoDate = Now
                    ReverseAuthorised = 1
                    ReverseEntrySpr = pSpr
                ElseIf intPassRej = TransactionPassRejectEnum.Reject Then
                    ReversalRemarks = "" : ReverseEntryDate = DBNull.Value : ReverseEntryOpr = 0
                End If
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectForReversePost", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Records the operator's reversal request with remarks and the current time. Status and both
    ''' authorised flags are left as loaded; approval is recorded separately by
    ''' PassRejectForReversePost.
    ''' </summary>
    Public Function MarkEntryAsReverse(ByVal pAutoNo As Integer, ByVal pOpr As Integer, ByVal pRevRemarks As String) As Boolean
        Try
            If GetRecord(pAutoNo) Then
                ReversalRemarks = pRevRemarks : ReverseEntryOpr = pOpr : ReverseEntryDate = Now
                Return InsertUpdateRecord(DataUpdateEnum.Update)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkEntryAsReverse", gModuleName)
        End Try
    End Function

End Class
