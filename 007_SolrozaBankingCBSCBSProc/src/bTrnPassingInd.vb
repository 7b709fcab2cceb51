' Records passing-indicator reason codes: each record holds an auto number, a transaction date, a
' branch, a reason code and remarks, moved to and from the data layer class dTrnPassingInd.
' GetRecord fills rsMain and the properties from the first matching row. InsertUpdateRecord writes
' the properties into row 0 of rsMain and saves the table. GeneratePassIndEntries splits a
' pipe-separated list of codes and calls InsertUpdateRecord once per code, reusing the same
' properties. Dispose clears and releases rsMain, and later calls to Dispose do nothing.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Public Class bTrnPassingInd : Inherits BusinessCommon
    Implements IDisposable
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnPassingInd"
    Private mvarAuto As Integer
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarReasonCode As Short
    Private mvarRemarks As String
    Private rsMain As DataTable

    Public Property AutoID() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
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

    Public Property ReasonCode() As Short
        Get
            Return mvarReasonCode
        End Get
        Set(ByVal Value As Short)
            mvarReasonCode = Value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property
    ''' <summary>
    ''' Null numbers become 0 and a null Remarks becomes an empty string. FillRs reverses this, so 0
    ''' and "" are saved as null.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                ReasonCode = IIf(IsDBNull(.Rows(0)("ReasonCode")), 0, .Rows(0)("ReasonCode"))
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    Private Sub FillRs()
        Try
            'Passing values in the Recordset
            With rsMain
                .Rows(0)("Auto") = IIf(AutoID = 0, DBNull.Value, AutoID)
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("ReasonCode") = IIf(ReasonCode = 0, DBNull.Value, ReasonCode)
                .Rows(0)("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' pTrnDate is an Object and goes to the data layer unchanged, so DBNull or a Date may be
    ''' passed. A miss returns False but still replaces rsMain.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchId As Integer) As Boolean

        Try
            Using _dClass As New dTrnPassingInd
                rsMain = _dClass.GetRecord(pAutoNo, pTrnDate, pBranchId, Nothing)
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End Using
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Try
            Dim rsNew As DataRow
            Using _dclass As New dTrnPassingInd
                ' In Insert mode the table is reloaded on every call, so rows added by an earlier
                ' insert are not sent again with the next one.
                If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    rsMain = New DataTable
                    GetRecord(0, TrnDate, BranchCode)
                End If
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    rsNew = rsMain.NewRow()
                    rsMain.Rows.Add(rsNew)
                End If
                FillRs()
                InsertUpdateRecord = _dclass.InsertUpdateRecord(rsMain)
            End Using
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    'COMMON
    Public Function GeneratePassIndEntries(ByVal strPassInd As String, ByVal pAuto As Integer, ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pRemarks As String) As Boolean
        ' The result is True whenever no exception is raised. An empty strPassInd inserts nothing
        ' and still returns True.
        GeneratePassIndEntries = True
        Try
            If strPassInd <> "" Then
                Dim ArrData As Object
                ArrData = Split(strPassInd, "|")
                Dim i As Short
                ' The loop stops at UBound - 1, so the piece after the last "|" is skipped. For
                ' example, "3|5|" splits into "3", "5" and "", and only 3 and 5 are inserted. For
                ' "3|5", only 3 is inserted.
                For i = 0 To UBound(ArrData) - 1
                    AutoID = pAuto
                    BranchCode = pBranchCode
                    ' Option Strict Off converts the string piece to Short here. A non-numeric
                    ' piece throws, the error is wrapped by the Catch below, and the remaining
                    ' codes are not inserted.
                    ReasonCode = ArrData(i)
                    TrnDate = pTrnDate
                    Remarks = pRemarks
                    InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GeneratePassIndEntries", gModuleName)
        End Try
    End Function

#Region " IDisposable Support "


    Private disposed As Boolean = False    ' To detect redundant calls

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

        ' The disposed flag makes a second call a no-op. The table's rows are cleared before the
        ' table itself is disposed.
        If Not Me.disposed Then
            Me.disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub

#End Region

End Class
