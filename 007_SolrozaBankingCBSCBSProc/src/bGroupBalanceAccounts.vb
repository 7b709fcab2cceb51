' Loads, saves, lists and deletes group-balance account rows by moving them between public
' properties and a one-row DataTable, rsMain, with dGroupBalanceAccounts doing the database work.
' GetRecord replaces rsMain with the data layer's result, copies row 0 into the properties and
' looks up AccountName from the account number. InsertUpdateRecord writes the properties into
' rsMain, either as a new row or over row 0, and hands the whole table to the data layer. An
' update therefore needs an earlier successful GetRecord on the same instance, because it edits
' the row that call loaded.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.dGroupBalanceAccounts
Public Class bGroupBalanceAccounts
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bGroupBalanceAccounts"

    ''' <summary>
    ''' Zero in Acno and BranchCode and an empty ApplyBy are written as NULL, and NULL is read back
    ''' as zero or empty, so after a round trip the two cannot be told apart.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarApplyBy As String
    Public AccountName As String
    Private mvarBranchCode As Integer

    ''' <summary>
    ''' Holds the result of the last GetRecord; FillRsGrpBal builds new rows from its columns.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property ApplyBy() As String
        Get
            ApplyBy = mvarApplyBy
        End Get
        Set(ByVal Value As String)
            mvarApplyBy = Value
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

    ''' <summary>
    ''' Reads only row 0, so rsMain must hold at least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Acno = CDbl(IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno")))
                ApplyBy = CStr(IIf(IsDBNull(.Rows(0).Item("ApplyBy")), "", .Rows(0).Item("ApplyBy")))
                mvarBranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("ApplyBy") = IIf(ApplyBy = "", DBNull.Value, ApplyBy)
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' For Insert a new row with rsMain's columns is filled and appended; for other modes row 0 is
    ''' overwritten, which fails if rsMain is empty, and the row from NewRow is never added.
    ''' </summary>
    Private Sub FillRsGrpBal(ByRef UpdateMode As DataUpdateEnum)
        Dim NewRow As DataRow
        Try
            NewRow = rsMain.NewRow
            If UpdateMode = DataUpdateEnum.Insert Then
                NewRow("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                NewRow("ApplyBy") = IIf(ApplyBy = "", DBNull.Value, ApplyBy)
                NewRow("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                rsMain.Rows.Add(NewRow)
            Else
                With rsMain
                    .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                    .Rows(0).Item("ApplyBy") = IIf(ApplyBy = "", DBNull.Value, ApplyBy)
                    .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAcNo As Double, ByVal pType As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dGroupBalanceAccounts As New dGroupBalanceAccounts
        Dim sSQL As String = ""
        Try
            dGroupBalanceAccounts = New dGroupBalanceAccounts
            rsMain = dGroupBalanceAccounts.GetRecord(pAcNo, pType, sSQL, Nothing)
            ' With no match the properties keep their previous values and False is returned.
            If rsMain.Rows.Count = 0 Then
                GetRecord = False
            Else
                Call FillProperties()
                ' AccountName comes from a separate lookup on the account number just read, not
                ' from the table.
                AccountName = gAccountName(mvarAcno)
                GetRecord = True
            End If
            dGroupBalanceAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dGroupBalanceAccounts As New dGroupBalanceAccounts
        Dim bOk As Boolean
        Try
            dGroupBalanceAccounts = New dGroupBalanceAccounts
            ' On insert, reloading with key 0 gives rsMain the data layer's column layout before a
            ' row is added; on update rsMain still holds the row from the last GetRecord, which is
            ' edited in place.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0, 0)
            End If

            Call FillRsGrpBal(UpdateMode)
            bOk = dGroupBalanceAccounts.InsertUpdateRecord(rsMain)

            dGroupBalanceAccounts = Nothing
            If bOk = True Then
            End If
            InsertUpdateRecord = bOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dGroupBalanceAccounts As New dGroupBalanceAccounts
        Dim rsTemp As New DataTable
        Try
            dGroupBalanceAccounts = New dGroupBalanceAccounts
            rsTemp = dGroupBalanceAccounts.GetList()
            ' An empty list comes back as Nothing, not as an empty table, so callers must test for
            ' Nothing.
            If rsTemp.Rows.Count = 0 Then
                GetList = Nothing
            Else
                GetList = rsTemp
            End If
            dGroupBalanceAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pAcNo As String) As Boolean
        Dim dGroupBalanceAccounts As New dGroupBalanceAccounts
        Try
            ' The account number goes to the data layer as a string, unchanged.
            DeleteRecord = dGroupBalanceAccounts.DeleteRecord(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        End Try
    End Function

End Class
