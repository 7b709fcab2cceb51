' Holds one loose cheque book record: loaded through dLooseChequeBook into rsMain, copied into
' properties by FillProperties, and copied back by FillRs just before InsertUpdateRecord saves the
' table. PaidInd keeps one status character per cheque; the position of cheque N is N - StartPage
' + 1. GetRecord or GetRecordForMarking must run before CheqStatus or MarkPaid, because those read
' the loaded StartPage, PaidInd and Authorised. MarkPaid changes only the in-memory string, so
' InsertUpdateRecord is needed to keep the change. ChequeStatusMarking is separate: it loads,
' edits and saves its own table and never touches the properties.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.DataDef
Imports Solroza.Banking.CBS.CBSData
Public Class bLooseChequeBook
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLooseChequeBook"
    Private mvarAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarSeries As String
    Private mvarStartPage As Integer
    Private mvarPages As Int16
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the column is null; RefDate is the same.
    ''' </summary>
    Private mvarIssueDate As Object
    Private mvarIssueOperator As Int32
    Private mvarIssueSupervisor As Int32
    Private mvarStatus As Int16
    Private mvarRefDate As Object
    Private mvarRefOperator As Int32
    Private mvarRefSupervisor As Int32
    Private mvarPaidInd As String
    Private mvarAuthorised As Int16

    ''' <summary>
    ''' The table from the last load; FillProperties and FillRs work only on its first row.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow
    ''' <summary>
    ''' A null column becomes 0 for numbers, "" for strings and DBNull.Value for dates; any failure,
    ''' such as an empty table, is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            'Fills properties from datacolumns
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Series = IIf(IsDBNull(rsMain.Rows(0)("Series")), "", rsMain.Rows(0)("Series"))
            StartPage = IIf(IsDBNull(rsMain.Rows(0)("StartPage")), 0, rsMain.Rows(0)("StartPage"))
            Pages = IIf(IsDBNull(rsMain.Rows(0)("Pages")), 0, rsMain.Rows(0)("Pages"))
            IssueDate = IIf(IsDBNull(rsMain.Rows(0)("IssueDate")), DBNull.Value, rsMain.Rows(0)("IssueDate"))
            IssueOperator = IIf(IsDBNull(rsMain.Rows(0)("IssueOperator")), 0, rsMain.Rows(0)("IssueOperator"))
            IssueSupervisor = IIf(IsDBNull(rsMain.Rows(0)("IssueSupervisor")), 0, rsMain.Rows(0)("IssueSupervisor"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            RefDate = IIf(IsDBNull(rsMain.Rows(0)("RefDate")), DBNull.Value, rsMain.Rows(0)("RefDate"))
            RefOperator = IIf(IsDBNull(rsMain.Rows(0)("RefOperator")), 0, rsMain.Rows(0)("RefOperator"))
            RefSupervisor = IIf(IsDBNull(rsMain.Rows(0)("RefSupervisor")), 0, rsMain.Rows(0)("RefSupervisor"))
            PaidInd = IIf(IsDBNull(rsMain.Rows(0)("PaidInd")), "", rsMain.Rows(0)("PaidInd"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try

    End Sub

    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            ' This reverses FillProperties: a stored NULL loads as 0 and is written back as NULL.
            ' Status and Authorised are always written, so 0 is saved as 0.
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Series") = IIf(Series = "", DBNull.Value, Series)
            dr("StartPage") = IIf(StartPage = 0, DBNull.Value, StartPage)
            dr("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
            ' A DBNull loaded by FillProperties is not Nothing, so it is written back unchanged.
            dr("IssueDate") = IIf(IsNothing(IssueDate), DBNull.Value, IssueDate)
            dr("IssueOperator") = IIf(IssueOperator = 0, DBNull.Value, IssueOperator)
            dr("IssueSupervisor") = IIf(IssueSupervisor = 0, DBNull.Value, IssueSupervisor)
            dr("Status") = Status
            dr("RefDate") = IIf(IsNothing(RefDate), DBNull.Value, RefDate)
            dr("RefOperator") = IIf(RefOperator = 0, DBNull.Value, RefOperator)
            dr("RefSupervisor") = IIf(RefSupervisor = 0, DBNull.Value, RefSupervisor)
            dr("PaidInd") = IIf(PaidInd = "", DBNull.Value, PaidInd)
            dr("Authorised") = Authorised
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub


    Public Property Auto_Renamed() As Int32
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Int32)
            mvarAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property
    Public Property StartPage() As Integer
        Get
            StartPage = mvarStartPage
        End Get
        Set(ByVal Value As Integer)
            mvarStartPage = Value
        End Set
    End Property
    Public Property Pages() As Int16
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Int16)
            mvarPages = Value
        End Set
    End Property
    Public Property IssueDate() As Object
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarIssueDate = Value
        End Set
    End Property
    Public Property IssueOperator() As Int32
        Get
            IssueOperator = mvarIssueOperator
        End Get
        Set(ByVal Value As Int32)
            mvarIssueOperator = Value
        End Set
    End Property
    Public Property IssueSupervisor() As Int32
        Get
            IssueSupervisor = mvarIssueSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarIssueSupervisor = Value
        End Set
    End Property
    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property
    Public Property RefDate() As Object
        Get
            RefDate = mvarRefDate
        End Get
        Set(ByVal Value As Object)
            mvarRefDate = Value
        End Set
    End Property
    Public Property RefOperator() As Int32
        Get
            RefOperator = mvarRefOperator
        End Get
        Set(ByVal Value As Int32)
            mvarRefOperator = Value
        End Set
    End Property
    Public Property RefSupervisor() As Int32
        Get
            RefSupervisor = mvarRefSupervisor
        End Get
        Set(ByVal Value As Int32)
            mvarRefSupervisor = Value
        End Set
    End Property
    Public Property PaidInd() As String
        Get
            PaidInd = mvarPaidInd
        End Get
        Set(ByVal Value As String)
            mvarPaidInd = Value
        End Set
    End Property
    Public Property Authorised() As Int16
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Int16)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns NotAuthorised before PaidInd is read. With StartPage 1001 and cheque 1003, the
    ''' position is 3 and the third character of PaidInd is read.
    ''' </summary>
    Default Public ReadOnly Property CheqStatus(ByVal ChqNumber As Integer) As Solroza.Banking.CBS.Enums.EnumClass.ChequeBookStatusEnum
        Get
            Dim mode As Short
            If Authorised = 0 Then
                CheqStatus = ChequeBookStatusEnum.NotAuthorised
                Exit Property
            End If
            ' The result is narrowed to Short, so a difference beyond the Short range throws here.
            ' The exception is not wrapped, because the getter has no Try.
            mode = ChqNumber - StartPage + 1
            If mode > 0 And mode <= Len(PaidInd) Then
                ' Val turns the digit character into its number; a non-digit character gives 0.
                CheqStatus = Val(Mid(PaidInd, mode, 1))
            Else
                ' Covers cheque numbers below StartPage and positions past the end of PaidInd,
                ' including an empty PaidInd.
                CheqStatus = ChequeBookStatusEnum.NotFound
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns False when no row is found, and also when any exception happens, because the Catch
    ''' swallows it. If no row is found, the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim pData As dLooseChequeBook
        Try
            pData = New dLooseChequeBook
            rsMain = pData.GetRecord(pAutoNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            GetRecord = False
        Finally
            pData = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim pData As dLooseChequeBook
        Try
            pData = New dLooseChequeBook
            ' In insert mode, or before any load, GetRecord(0) supplies the table and a new row is
            ' added to it. If that table already has rows, the properties are reloaded from its
            ' first row before FillRs runs.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = pData.GetRecord(0)
                If rsMain.Rows.Count <> 0 Then FillProperties()
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' FillRs writes into the table's first row, so the properties must be set before this
            ' call.
            FillRs()
            InsertUpdateRecord = pData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            pData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the book for the branch, cheque number and alphabetic part. It returns True and fills
    ''' the properties only when at least one row comes back.
    ''' </summary>
    Public Function GetRecordForMarking(ByVal pBranchId As Integer, ByVal pChequeNumber As Integer, ByVal pChequeAlpha As String) As Boolean
        Dim pData As dLooseChequeBook
        Try
            pData = New dLooseChequeBook
            rsMain = pData.GetRecordForMarking(pBranchId, pChequeNumber, pChequeAlpha)
            If rsMain.Rows.Count > 0 Then
                GetRecordForMarking = True
                Call FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForMarking", g_modName)
        Finally
            pData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Changes only mvarPaidInd, and returns False when the cheque is outside the book. The
    ''' position is worked out as in CheqStatus.
    ''' </summary>
    Public Function MarkPaid(ByVal ChqNumber As Integer) As Boolean
        Dim pos As Short
        Try
            pos = ChqNumber - StartPage + 1
            If pos > 0 And pos <= Len(PaidInd) Then
                ' Str puts a leading space before a positive number, and Trim removes it so that
                ' exactly one character goes in.
                Mid(mvarPaidInd, pos, 1) = Trim(Str(ChequeBookStatusEnum.Paid))
                MarkPaid = True
            Else
                MarkPaid = False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkPaid", g_modName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' pInd values 1 to 4 mean Paid, Cleared, Lost and Unpaid. Any other value leaves PaidInd
    ''' unchanged but still saves the row. Returns False when no row matches.
    ''' </summary>
    Public Function ChequeStatusMarking(ByVal pInd As Int16, ByVal pAcNo As Double, ByVal pChequeNo As Int32, ByVal pChequeAlpha As String) As Boolean
        Dim pLooseCheque As dLooseChequeBook
        Dim pPosition As Int32
        Dim pDatatable As DataTable
        Dim pPaidInd As String
        Try
            pLooseCheque = New dLooseChequeBook
            ' The branch comes from gBranchCode(pAcNo). The table returned here is separate from
            ' rsMain.
            pDatatable = pLooseCheque.GetRecordForMarking(gBranchCode(pAcNo), pChequeNo, pChequeAlpha)
            If pDatatable.Rows.Count > 0 Then
                pPaidInd = pDatatable.Rows(0).Item("PaidInd")
                ' The position is not range-checked. If it falls before the start or past the end
                ' of the string, the Mid statement raises an error, which is rethrown through
                ' LANVOVEXError.
                pPosition = (pChequeNo - pDatatable.Rows(0).Item("StartPage")) + 1
                If pInd = 1 Then
                    Mid(pPaidInd, pPosition, 1) = ChequeStatus.Paid
                ElseIf pInd = 2 Then
                    Mid(pPaidInd, pPosition, 1) = ChequeStatus.Cleared
                ElseIf pInd = 3 Then
                    Mid(pPaidInd, pPosition, 1) = ChequeStatus.Lost
                ElseIf pInd = 4 Then
                    Mid(pPaidInd, pPosition, 1) = ChequeStatus.Unpaid
                End If
                ' The edited string must be put back into the row, because the Mid statement
                ' changes only the local copy.
                pDatatable.Rows(0).Item("PaidInd") = pPaidInd
                ChequeStatusMarking = pLooseCheque.InsertUpdateRecord(pDatatable)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChequeStatusMarking", g_modName)
        Finally
            pLooseCheque = Nothing
            pDatatable = Nothing
        End Try
    End Function
End Class
