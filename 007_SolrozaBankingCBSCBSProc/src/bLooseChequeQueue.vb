' Business-layer wrapper that keeps one loose-cheque queue record as properties and moves it to
' and from the dLooseChequeQueue data layer. GetRecord loads a table by auto number into rsMain
' and copies its first row into the properties through FillProperties. InsertUpdateRecord copies
' the properties back into the first row through FillRs and passes the whole table to the data
' layer for saving. rsMain persists between calls, so an update made without the InsertUpdate mode
' writes into the row that GetRecord loaded. Database nulls become 0 or "" when read, and those
' values become DBNull again when written.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bLooseChequeQueue

    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError so errors raised here carry this class's full name.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLooseChequeQueue"
    ''' <summary>
    ''' Set from the Auto column by FillProperties; FillRs never writes it back, so in this class it
    ''' only reflects the row that was loaded.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarPages As Short 'local copy
    Private mvarSeries As String 'local copy
    Private mvarStartNo As Integer 'local copy
    Private mvarNoofBooks As Short 'local copy
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the column is null; FillRs writes it to the
    ''' row unchanged.
    ''' </summary>
    Private mvarEntryDate As Object 'local copy
    Private mvarOperator As Integer 'local copy
    Private mvarSupervisor As Integer 'local copy
    Private mvarAuthorised As Short 'local copy
    Private mvarStatus As Short 'local copy
    Private mvarAuthoriseDate As Object 'local copy

    ''' <summary>
    ''' Table shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs; all of them work
    ''' on Rows(0) only.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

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

    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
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

    Public Property StartNo() As Integer
        Get
            StartNo = mvarStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartNo = Value
        End Set
    End Property

    Public Property NoofBooks() As Short
        Get
            NoofBooks = mvarNoofBooks
        End Get
        Set(ByVal Value As Short)
            mvarNoofBooks = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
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

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property AuthoriseDate() As Object
        Get
            AuthoriseDate = mvarAuthoriseDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoriseDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Requires rsMain to have at least one row; otherwise the Rows(0) access fails and the error
    ''' is rethrown through LANVOVEXError. Numeric and text nulls become 0 or "", while the two date
    ''' columns keep DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()


        Try
            Auto_Renamed = CInt(VB.IIf(IsDBNull(rsMain.Rows(0)("Auto")) = True, 0, rsMain.Rows(0)("Auto")))
            BranchCode = CInt(VB.IIf(IsDBNull(rsMain.Rows(0)("BranchCode")) = True, 0, rsMain.Rows(0)("BranchCode")))
            Pages = CShort(VB.IIf(IsDBNull(rsMain.Rows(0)("Pages")) = True, 0, rsMain.Rows(0)("Pages")))
            Series = CStr(VB.IIf(IsDBNull(rsMain.Rows(0)("Series")) = True, "", rsMain.Rows(0)("Series")))
            StartNo = CInt(VB.IIf(IsDBNull(rsMain.Rows(0)("StartNo")) = True, 0, rsMain.Rows(0)("StartNo")))
            NoofBooks = CShort(VB.IIf(IsDBNull(rsMain.Rows(0)("NoofBooks")) = True, 0, rsMain.Rows(0)("NoofBooks")))
            EntryDate = VB.IIf(IsDBNull(rsMain.Rows(0)("EntryDate")) = True, DBNull.Value, rsMain.Rows(0)("EntryDate"))
            OperatorID = CInt(VB.IIf(IsDBNull(rsMain.Rows(0)("Operator")) = True, 0, rsMain.Rows(0)("Operator")))
            Supervisor = CInt(VB.IIf(IsDBNull(rsMain.Rows(0)("Supervisor")) = True, 0, rsMain.Rows(0)("Supervisor")))
            Authorised = CShort(VB.IIf(IsDBNull(rsMain.Rows(0)("Authorised")) = True, 0, rsMain.Rows(0)("Authorised")))
            Status = CShort(VB.IIf(IsDBNull(rsMain.Rows(0)("Status")) = True, 0, rsMain.Rows(0)("Status")))
            AuthoriseDate = VB.IIf(IsDBNull(rsMain.Rows(0)("AuthoriseDate")) = True, DBNull.Value, rsMain.Rows(0)("AuthoriseDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties: a 0 or "" is stored as DBNull. For example, Pages = 0 writes null
    ''' and Pages = 50 writes 50, so a real zero cannot be saved in those columns. Authorised and
    ''' Status are written as they are, so 0 is stored as 0.
    ''' </summary>
    Private Sub FillRs()

        Try

            dr = rsMain.Rows(0)

            dr("BranchCode") = VB.IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Pages") = VB.IIf(Pages = 0, DBNull.Value, Pages)
            dr("Series") = VB.IIf(Series = "", DBNull.Value, Series)
            dr("StartNo") = VB.IIf(StartNo = 0, DBNull.Value, StartNo)
            dr("NoofBooks") = VB.IIf(NoofBooks = 0, DBNull.Value, NoofBooks)
            dr("EntryDate") = EntryDate
            dr("Operator") = VB.IIf(OperatorID = 0, DBNull.Value, OperatorID)
            dr("Supervisor") = VB.IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("Authorised") = Authorised
            dr("Status") = Status
            ' DBNull.Value is not Nothing, so a null date read by FillProperties passes through
            ' unchanged; only an unset property becomes DBNull here.
            dr("AuthoriseDate") = VB.IIf(IsNothing(AuthoriseDate) = True, DBNull.Value, AuthoriseDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when a row is found. With zero rows the function ends without a Return and
    ''' yields False. Any exception is swallowed and also gives False, unlike the other public
    ''' methods, which rethrow. rsMain is replaced even when the table is empty.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim dLCQ As dLooseChequeQueue
        Try
            dLCQ = New dLooseChequeQueue

            rsMain = dLCQ.GetRecord(pAutoNo, Nothing)
            ' In a single-line If, both statements after Then belong to the condition, so the
            ' return happens only when a row exists.
            If rsMain.Rows.Count <> 0 Then FillProperties() : Return True
        Catch ex As Exception
            Return False
        Finally
            dLCQ = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In InsertUpdate mode, or when nothing was loaded, this builds a new row; otherwise it edits
    ''' the row loaded by GetRecord. UpdateMode is passed ByRef but is never changed here.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dLCQ As dLooseChequeQueue
        Dim blnSaved As Boolean
        Try
            dLCQ = New dLooseChequeQueue

            ' The new-record path calls the data layer's GetRecord(0) to get a table with the right columns.
            ' FillRs fills Rows(0), so this path relies on that table having no rows. With no
            ' rows, FillProperties is skipped and the values set by the caller are kept.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.InsertUpdate Then
                rsMain = dLCQ.GetRecord(0, Nothing)
                If rsMain.Rows.Count <> 0 Then FillProperties()
                ' Uses the branch's working date, so BranchCode must be set before the call for a
                ' new record.
                EntryDate = FetchWorkingDate(BranchCode)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            Me.FillRs()
            ' The data layer receives the full table, whose first row holds the values written by
            ' FillRs, and its result is returned directly.
            blnSaved = dLCQ.InsertUpdateRecord(rsMain)
            Return blnSaved
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dLCQ = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Thin pass-through to the data layer; pSpr defaults to 0 when omitted, and errors are wrapped
    ''' with this method's name.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dLCQ As dLooseChequeQueue
        Try
            dLCQ = New dLooseChequeQueue
            Return dLCQ.GetListForAuthorisation(pBranchId, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", g_modName)
        Finally
            dLCQ = Nothing
        End Try
    End Function
End Class
