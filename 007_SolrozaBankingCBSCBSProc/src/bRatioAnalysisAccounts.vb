' Loads, saves, lists and deletes ratio-analysis account entries (account number, code and status)
' by passing DataTables between this class's properties and a dRatioAnalysisAccounts data object.
' The rsMain table links the calls: GetRecord fills it and copies its first row into the fields,
' and InsertUpdateRecord writes the fields into that row, or into a new one, before handing the
' table to the data object. An update therefore needs a GetRecord that found a row first, while an
' insert rebuilds rsMain itself. Zero and database null are treated as the same value in both
' directions.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.SqlClient

Public Class bRatioAnalysisAccounts
    Inherits BusinessCommon
    ''' <summary>
    ''' This module name is passed to LANVOVEXError with each method name when an error is rethrown.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bRatioAnalysisAccounts"

    ''' <summary>
    ''' Filled from the loaded row only; no save path writes it back.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarAcno As Double
    Public AccountName As String
    Private mvarPercentage As Decimal
    ''' <summary>
    ''' Stored as Short although the Code property is Integer, so with Option Strict Off, setting
    ''' Code to 40000 throws an overflow error when it converts to Short.
    ''' </summary>
    Private mvarCode As Short
    Private mvarStatus As Short
    ''' <summary>
    ''' Holds the most recent table returned by the data object; its first row is the record that
    ''' FillProperties reads and FillRsRationAnalysis edits.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set

    End Property


    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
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

    Private Sub FillProperties()
        Try
            With rsMain
                ' A null column becomes 0, so a NULL Code reads back as 0, just as
                ' FillRsRationAnalysis stores a Code of 0 as NULL.
                mvarAuto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                mvarCode = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                mvarStatus = IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            With rsMain
                .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0)("status") = Status
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Private Sub FillRsRationAnalysis(ByRef UpdateMode As DataUpdateEnum)
        Dim rsRow As DataRow = Nothing
        Try
            rsRow = rsMain.NewRow

            ' An insert adds a fresh row that takes rsMain's columns; any other mode edits
            ' Rows(0), which fails unless an earlier GetRecord found a row.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsRow("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                rsRow("Code") = IIf(Code = 0, DBNull.Value, Code)
                rsRow("status") = IIf(Status = 0, DBNull.Value, Status)
                rsMain.Rows.Add(rsRow)
            Else
                With rsMain
                    rsRow = .Rows(0)

                    rsRow("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                    rsRow("Code") = IIf(Code = 0, DBNull.Value, Code)
                    rsRow("status") = IIf(Status = 0, DBNull.Value, Status)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAcNo As Double, ByVal pCode As Short, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dataObj As New dRatioAnalysisAccounts
        Dim errorDescription As String = ""
        Try
            dataObj = New dRatioAnalysisAccounts
            ' On failure the data object is given errorDescription, but GetRecord never checks it;
            ' only an exception or an empty table changes the outcome.
            rsMain = dataObj.GetRecord(pAcNo, pCode, errorDescription, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                AccountName = gAccountName(mvarAcno)
                ' With no rows the function ends without setting its result, so it returns False
                ' and leaves the current properties unchanged.
                GetRecord = True
                Exit Function
            Else
                dataObj = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim isSaved As Boolean
        Dim dataObj As New dRatioAnalysisAccounts
        Try
            dataObj = New dRatioAnalysisAccounts
            ' For an insert, rsMain is replaced by the table that GetRecord(0, 0) returns. If that
            ' lookup finds a row, FillProperties overwrites the caller's Acno, Code and Status
            ' with that row's values before they are copied into the new row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0, 0)
            End If

            FillRsRationAnalysis(UpdateMode)

            isSaved = dataObj.InsertUpdateRecord(rsMain)
            dataObj = Nothing
            If isSaved Then
            End If
            InsertUpdateRecord = isSaved
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dataObj As New dRatioAnalysisAccounts
        Dim Acnos As New DataTable

        Try
            dataObj = New dRatioAnalysisAccounts
            Acnos = dataObj.GetList()
            ' An empty result comes back as Nothing rather than an empty table, so callers must
            ' test for Nothing before using the result.
            If Acnos.Rows.Count <> 0 Then
                Return Acnos
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pAcNo As String) As Boolean
        Dim dataObj As New dRatioAnalysisAccounts

        Try

            ' The account number is passed on as a string, unlike the Double that GetRecord takes.
            DeleteRecord = dataObj.DeleteRecord(pAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        End Try
    End Function

    Public Function GetRatioAnalysisCodeList(ByVal code As Integer) As DataTable
        Dim dataObj As New dRatioAnalysisAccounts
        Dim rsData As New DataTable

        Try
            dataObj = New dRatioAnalysisAccounts
            rsData = dataObj.GetRatioAnalysisCodeList(code)
            ' As with GetList, no matching codes gives Nothing instead of an empty table.
            If rsData.Rows.Count <> 0 Then
                Return rsData
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRatioAnalysisCodeList", g_modName)
        End Try
    End Function
End Class
