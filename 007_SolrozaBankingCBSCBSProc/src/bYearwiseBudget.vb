' Holds one yearwise budget row for a branch, financial year and expense account, with its amounts
' and entry and correction details. GetRecord loads the row through dYearwiseBudget into rsMain,
' and FillProperties copies row 0 of that table into the properties. InsertUpdateRecord copies the
' properties back into row 0 with FillRs, passes the table to the data layer and then refreshes
' the properties from it. GetList and GetRecIns pass straight through to the data layer. Every
' failure is rethrown through LANVOVEXError, tagged with the module name and a method name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bYearwiseBudget
    Inherits BusinessCommon 'Solroza.Banking.CBS.CBSProc.BusinessCommon


    'unique table name & module to be used for error tracking
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bYearwiseBudget"

    'local variable(s) to hold property value(s)
    Private mvarBranchCode As Integer
    Private mvarFinancialYear As Integer
    Private mvarAcNo As Double
    Private mvarAllocatedAmt As Double
    Private mvarActualAmount As Double
    Private mvarAmtForNextMonth As Double
    Private mvarTotalAmount As Double
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer
    Private mvarEntryTime As Date
    Private mvarStatus As Integer
    Private mvarCorrOpr As Integer
    Private mvarCorrNode As Integer
    ''' <summary>
    ''' Table from the last GetRecord, shared by FillProperties, FillRs and InsertUpdateRecord,
    ''' which all work on its row 0 only; it stays Nothing until GetRecord or an insert sets it.
    ''' </summary>
    Private rsMain As System.Data.DataTable

    Public Sub New()

    End Sub

    'Branch Code
    Public Property BranchCode() As Integer
        Get
            BranchCode = Me.mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            Me.mvarBranchCode = Value
        End Set
    End Property

    'Financial Year
    Public Property FinancialYear() As Integer
        Get
            FinancialYear = Me.mvarFinancialYear
        End Get
        Set(ByVal Value As Integer)
            Me.mvarFinancialYear = Value
        End Set
    End Property

    'GL Code of Expense Head
    Public Property AcNo() As Double
        Get
            AcNo = Me.mvarAcNo
        End Get
        Set(ByVal Value As Double)
            Me.mvarAcNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Amounts like this one are saved as null when zero and read back as zero, so after a save and
    ''' reload a zero amount and an empty column look the same.
    ''' </summary>
    Public Property AllocatedAmt() As Double
        Get
            AllocatedAmt = Me.mvarAllocatedAmt
        End Get
        Set(ByVal Value As Double)
            Me.mvarAllocatedAmt = Value
        End Set
    End Property

    Public Property ActualAmount() As Double
        Get
            ActualAmount = Me.mvarActualAmount
        End Get
        Set(ByVal Value As Double)
            Me.mvarActualAmount = Value
        End Set
    End Property

    Public Property AmtForNextMonth() As Double
        Get
            AmtForNextMonth = Me.mvarAmtForNextMonth
        End Get
        Set(ByVal Value As Double)
            Me.mvarAmtForNextMonth = Value
        End Set
    End Property


    Public Property TotalAmount() As Double
        Get
            TotalAmount = Me.mvarTotalAmount
        End Get
        Set(ByVal Value As Double)
            Me.mvarTotalAmount = Value
        End Set
    End Property


    'Entry Operator Code
    Public Property EntryOpr() As Integer
        Get
            EntryOpr = Me.mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            Me.mvarEntryOpr = Value
        End Set
    End Property

    'Entry Node
    Public Property EntryNode() As Integer
        Get
            EntryNode = Me.mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            Me.mvarEntryNode = Value
        End Set
    End Property

    'Status of entry
    Public Property Status() As Integer
        Get
            Status = Me.mvarStatus
        End Get
        Set(ByVal Value As Integer)
            Me.mvarStatus = Value
        End Set
    End Property

    'Corrective Operator Code
    Public Property CorrOpr() As Integer
        Get
            CorrOpr = Me.mvarCorrOpr
        End Get
        Set(ByVal Value As Integer)
            Me.mvarCorrOpr = Value
        End Set
    End Property

    'Corrective Node
    Public Property CorrNode() As Integer
        Get
            CorrNode = Me.mvarCorrNode
        End Get
        Set(ByVal Value As Integer)
            Me.mvarCorrNode = Value
        End Set
    End Property

    'Entry Time
    Public Property EntryTime() As Date
        Get
            EntryTime = Me.mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            Me.mvarEntryTime = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads only the first row of rsMain. If rsMain has no rows, the failure is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain

                ' Each column is read from row 0 only, and a DBNull becomes 0, so no property
                ' holds null. IIf evaluates both branches, and Option Strict Off lets its Object
                ' result convert implicitly to the property type.
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.FinancialYear = IIf(IsDBNull(.Rows(0).Item("FinancialYear")), 0, .Rows(0).Item("FinancialYear"))
                Me.AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))

                Me.AllocatedAmt = IIf(IsDBNull(.Rows(0).Item("AllocatedAmt")), 0, .Rows(0).Item("AllocatedAmt"))
                Me.ActualAmount = IIf(IsDBNull(.Rows(0).Item("ActualAmount")), 0, .Rows(0).Item("ActualAmount"))
                Me.AmtForNextMonth = IIf(IsDBNull(.Rows(0).Item("AmtForNextMonth")), 0, .Rows(0).Item("AmtForNextMonth"))
                Me.TotalAmount = IIf(IsDBNull(.Rows(0).Item("TotalAmount")), 0, .Rows(0).Item("TotalAmount"))

                Me.EntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))
                Me.EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))

                ' A null entry time takes the clock time at the moment of reading, not a stored
                ' value.
                Me.EntryTime = IIf(IsDBNull(.Rows(0).Item("EntryTime")), Date.Now, .Rows(0).Item("EntryTime"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Me.CorrOpr = IIf(IsDBNull(.Rows(0).Item("CorrOpr")), 0, .Rows(0).Item("CorrOpr"))
                Me.CorrNode = IIf(IsDBNull(.Rows(0).Item("CorrNode")), 0, .Rows(0).Item("CorrNode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, which must already exist; InsertUpdateRecord
    ''' calls it just before handing the table to the data layer.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Both branches give the property value, so key columns are always written as
                ' numbers: a zero key is stored as 0, never as null.
                .Rows(0).Item("BranchCode") = IIf(Me.BranchCode = 0, 0, Me.BranchCode)
                .Rows(0).Item("FinancialYear") = IIf(Me.FinancialYear = 0, 0, Me.FinancialYear)
                .Rows(0).Item("AcNo") = IIf(Me.AcNo = 0, 0, Me.AcNo)

                ' Zero amounts become DBNull. For example, AllocatedAmt 0 writes null while 1500
                ' writes 1500, and FillProperties turns that null back into 0.
                .Rows(0).Item("AllocatedAmt") = IIf(Me.AllocatedAmt = 0, DBNull.Value, Me.AllocatedAmt)
                .Rows(0).Item("ActualAmount") = IIf(Me.ActualAmount = 0, DBNull.Value, Me.ActualAmount)
                .Rows(0).Item("AmtForNextMonth") = IIf(Me.AmtForNextMonth = 0, DBNull.Value, Me.AmtForNextMonth)
                .Rows(0).Item("TotalAmount") = IIf(Me.TotalAmount = 0, DBNull.Value, Me.TotalAmount)

                .Rows(0).Item("EntryOpr") = IIf(Me.EntryOpr = 0, DBNull.Value, Me.EntryOpr)
                .Rows(0).Item("EntryNode") = IIf(Me.EntryNode = 0, DBNull.Value, Me.EntryNode)

                ' Both branches give the same value, so the entry time is copied unchanged.
                .Rows(0).Item("EntryTime") = IIf(Me.EntryTime = Date.Now, Me.EntryTime, Me.EntryTime)
                .Rows(0).Item("Status") = IIf(Me.Status = 0, DBNull.Value, Me.Status)
                .Rows(0).Item("CorrOpr") = IIf(Me.CorrOpr = 0, DBNull.Value, Me.CorrOpr)
                .Rows(0).Item("CorrNode") = IIf(Me.CorrNode = 0, DBNull.Value, Me.CorrNode)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the data layer's list for the branch and year unchanged. The Finally block only
    ''' clears local references after the return value is fixed, so the caller still receives the
    ''' table.
    ''' </summary>
    Public Function GetList(ByVal Branchcode As Integer, ByVal Fyear As Integer) As System.Data.DataTable
        Dim rs As New System.Data.DataTable
        Dim m_DB As dYearwiseBudget

        Try
            m_DB = New dYearwiseBudget
            rs = m_DB.GetList(Branchcode, Fyear)
            Return rs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        Finally
            rs = Nothing
            m_DB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's GetRecIns table for the branch and year unchanged, and clears local
    ''' references the same way as GetList.
    ''' </summary>
    Public Function GetRecIns(ByVal Branchcode As Integer, ByVal Fyear As Integer) As System.Data.DataTable
        Dim rs As New System.Data.DataTable
        Dim m_DB As dYearwiseBudget

        Try
            m_DB = New dYearwiseBudget
            rs = m_DB.GetRecIns(Branchcode, Fyear)
            Return rs

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        Finally
            rs = Nothing
            m_DB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns, even an empty table. It returns True
    ''' and refreshes the properties only when that table is non-null and has at least one row;
    ''' otherwise the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal Branchcode As Integer, ByVal Fyear As Integer, ByVal ACNo As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim m_dbYearwiseBudget As dYearwiseBudget
        Try
            m_dbYearwiseBudget = New dYearwiseBudget
            Me.rsMain = m_dbYearwiseBudget.GetRecord(Branchcode, Fyear, ACNo, Nothing)
            GetRecord = False
            If Not (Me.rsMain Is Nothing) Then
                If Me.rsMain.Rows.Count > 0 Then
                    Me.FillProperties()
                    GetRecord = True
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            'closing dbResults object for garbage collection
            m_dbYearwiseBudget = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim DBAccess As New dYearwiseBudget
        Try
            DBAccess = New dYearwiseBudget

            If UpdateMode = DataUpdateEnum.Insert Then
                If Me.rsMain Is Nothing Then
                    Me.rsMain = New System.Data.DataTable
                End If
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' For an insert, rsMain becomes what GetRecord returns for zero keys. A new row
                ' built from that table's columns is then appended.
                Me.GetRecord(0, 0, 0)
                Dim newRow As DataRow = Me.rsMain.NewRow
                Me.rsMain.Rows.Add(newRow)
            End If
            ' FillRs writes into row 0, so in update mode rsMain must still hold the row loaded by
            ' an earlier GetRecord.
            FillRs()
            InsertUpdateRecord = DBAccess.InsertUpdateRecord(rsMain)
            ' The properties are reloaded from row 0 of the same table after the save, so they
            ' reflect whatever the data layer left in it.
            FillProperties()
            DBAccess = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function
End Class
