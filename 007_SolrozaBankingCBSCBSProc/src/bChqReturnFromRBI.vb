' Holds one cheque-return record and moves it between properties and a DataTable obtained from
' dChqReturnFromRBI. GetRecord loads rsMain by Auto, return date and branch, then copies its first
' row into the properties. InsertUpdateRecord reloads or reuses that table, adds a blank row for
' inserts, copies the properties into the first row with FillRs, saves through the data class and,
' on success, reads the row back. FillRs and FillProperties mirror each other: zero numbers and
' empty strings are stored as DBNull, and DBNull reads back as zero or an empty string. The two
' dates pass through as DBNull.Value. Failures are wrapped by LANVOVEXError with the method name
' and gModuleName and rethrown.
Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bChqReturnFromRBI
    Inherits BusinessCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bChqReturnFromRBI"
    Private mvarAuto As Integer
    ''' <summary>
    ''' Object so it can hold DBNull.Value for a missing return date; FillRs copies it into the row
    ''' as is.
    ''' </summary>
    Private mvarReturnDate As Object
    Private mvarBranchCode As Integer
    Private mvarBCBCode As String
    Private mvarChqNo As Integer
    ''' <summary>
    ''' Object for the same reason as mvarReturnDate; it holds DBNull.Value when the ChqDate column
    ''' is null.
    ''' </summary>
    Private mvarChqDate As Object
    Private mvarAmount As Decimal
    Private mvarReturned As Short
    Private mvarRetReasonCode As Short
    Private mvarRetReason As String
    Private mvarOpr As String
    Private mvarSpr As String
    Private mvarStatus As Short
    ''' <summary>
    ''' Used by all four methods below, and each of them reads or writes only Rows(0).
    ''' </summary>
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property ReturnDate() As Object
        Get
            ReturnDate = mvarReturnDate
        End Get
        Set(ByVal value As Object)
            mvarReturnDate = value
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

    Public Property BCBCode() As String
        Get
            BCBCode = mvarBCBCode
        End Get
        Set(ByVal value As String)
            mvarBCBCode = value
        End Set
    End Property

    Public Property ChqNo() As Integer
        Get
            ChqNo = mvarChqNo
        End Get
        Set(ByVal value As Integer)
            mvarChqNo = value
        End Set
    End Property

    Public Property ChqDate() As Object
        Get
            ChqDate = mvarChqDate
        End Get
        Set(ByVal value As Object)
            mvarChqDate = value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property

    Public Property Returned() As Short
        Get
            Returned = mvarReturned
        End Get
        Set(ByVal value As Short)
            mvarReturned = value
        End Set
    End Property

    Public Property RetReasonCode() As Short
        Get
            RetReasonCode = mvarRetReasonCode
        End Get
        Set(ByVal value As Short)
            mvarRetReasonCode = value
        End Set
    End Property

    Public Property RetReason() As String
        Get
            RetReason = mvarRetReason
        End Get
        Set(ByVal value As String)
            mvarRetReason = value
        End Set
    End Property

    Public Property Opr() As String
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As String)
            mvarOpr = value
        End Set
    End Property

    Public Property Spr() As String
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal value As String)
            mvarSpr = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                Me.AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Me.ReturnDate = IIf(IsDBNull(.Rows(0).Item("ReturnDate")), DBNull.Value, .Rows(0).Item("ReturnDate"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' String columns map DBNull to an empty string, so after a load these properties
                ' hold "" rather than Nothing for null columns.
                Me.BCBCode = IIf(IsDBNull(.Rows(0).Item("BCBCode")), "", .Rows(0).Item("BCBCode"))
                Me.ChqNo = IIf(IsDBNull(.Rows(0).Item("ChqNo")), 0, .Rows(0).Item("ChqNo"))
                Me.ChqDate = IIf(IsDBNull(.Rows(0).Item("ChqDate")), DBNull.Value, .Rows(0).Item("ChqDate"))
                ' A null Amount becomes 0; a stored 1500.50 converts to the Decimal 1500.50
                ' unchanged.
                Me.Amount = IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount"))
                Me.Returned = IIf(IsDBNull(.Rows(0).Item("Returned")), 0, .Rows(0).Item("Returned"))
                Me.RetReasonCode = IIf(IsDBNull(.Rows(0).Item("RetReasonCode")), 0, .Rows(0).Item("RetReasonCode"))
                Me.RetReason = IIf(IsDBNull(.Rows(0).Item("RetReason")), "", .Rows(0).Item("RetReason"))
                Me.Opr = IIf(IsDBNull(.Rows(0).Item("Opr")), "", .Rows(0).Item("Opr"))
                Me.Spr = IIf(IsDBNull(.Rows(0).Item("Spr")), "", .Rows(0).Item("Spr"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Auto is not written here, so the row keeps whatever Auto it already holds;
                ' ReturnDate goes in unchanged, including DBNull.Value.
                .Rows(0).Item("ReturnDate") = Me.ReturnDate
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, DBNull.Value, Me.BranchCode)
                ' In VB, Nothing = "" is True, so both an unset and an empty BCBCode are stored as
                ' DBNull.
                .Rows(0).Item("BCBCode") = IIf(Me.BCBCode = "", DBNull.Value, Me.BCBCode)
                .Rows(0).Item("ChqNo") = IIf(Me.ChqNo = 0, DBNull.Value, Me.ChqNo)
                .Rows(0).Item("ChqDate") = Me.ChqDate
                ' An Amount of 0 is stored as null in the row and comes back as 0 through
                ' FillProperties.
                .Rows(0).Item("Amount") = IIf(Me.Amount = 0, DBNull.Value, Me.Amount)
                ' Returned 1 is stored as 1, while Returned 0 becomes DBNull and reads back as 0.
                .Rows(0).Item("Returned") = IIf(Me.Returned = 0, DBNull.Value, Me.Returned)
                .Rows(0).Item("RetReasonCode") = IIf(Me.RetReasonCode = 0, DBNull.Value, Me.RetReasonCode)
                .Rows(0).Item("RetReason") = IIf(Me.RetReason = "", DBNull.Value, Me.RetReason)
                .Rows(0).Item("Opr") = IIf(Me.Opr = "", DBNull.Value, Me.Opr)
                .Rows(0).Item("Spr") = IIf(Me.Spr = "", DBNull.Value, Me.Spr)
                ' Status follows the same zero-to-null rule, so only non-zero status values reach
                ' the row as numbers.
                .Rows(0).Item("Status") = IIf(Me.Status = 0, DBNull.Value, Me.Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data class yields at least one row; pRtnDate is passed through
    ''' untouched, so it may be DBNull.Value.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, ByVal pRtnDate As Object, ByVal pBranchCode As Integer) As Boolean
        Dim DB As New dChqReturnFromRBI
        Try
            rsMain = DB.GetRecord(pAuto, pRtnDate, pBranchCode, "", Nothing)
            ' An empty result leaves the properties as they were and returns the default False.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            DB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is taken ByRef but never assigned here, so the caller's value is unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim DB As New dChqReturnFromRBI
        Try
            ' Or evaluates both sides. An insert, or a save with no earlier GetRecord, reloads
            ' rsMain through GetRecord with Auto 0 and the current ReturnDate and BranchCode,
            ' which replaces the new DataTable. An update after GetRecord reuses the loaded table.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0, mvarReturnDate, mvarBranchCode)
            End If
            'add a record when need to insert
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim drMain As DataRow
                drMain = rsMain.NewRow
                rsMain.Rows.Add(drMain)
            End If
            Call FillRs()
            ' The whole table goes to the data class, and its Boolean result becomes this
            ' function's result.
            InsertUpdateRecord = DB.InsertUpdateRecord(rsMain)
            ' Re-reading after a successful save brings Auto and the other properties in line with
            ' the row that was saved.
            If InsertUpdateRecord Then Call FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            DB = Nothing
        End Try
    End Function

End Class
