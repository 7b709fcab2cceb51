' Manages profit-sharing account rows, each holding an account number, a code, a percentage and a
' status, by moving them between public properties and a one-row DataTable, rsMain, with
' dProfitSharingAccounts doing the database work. GetRecord loads a row by account number and code
' and copies it into the properties. InsertUpdateRecord first audits an update through
' RecordChanges, which compares the loaded row with the edited properties. It then writes the
' properties into rsMain, saves it and reads row 0 back. Inserts are logged with ADDChangeHistory
' and updates with bChangeHistory entries that share one batch number, both tagged with
' CorrectedOpr and CorrectedNode.
Imports System.Data
Imports System.Math
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.dProfitSharingAccounts
Imports System.Data.SqlClient


Public Class bProfitSharingAccounts
    Inherits BusinessCommon

    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bProfitSharingAccounts"

    ''' <summary>
    ''' Auto is read from the table but never written back by FillRs or FillRsGrpBal; it is passed
    ''' with every change-history entry.
    ''' </summary>
    Private mvarAuto As Int32
    Private mvarAcno As Double
    Public AccountName As String
    Private mvarPercentage As Decimal
    Private mvarCode As Int16
    Private mvarStatus As Int16

    Private rsMain As New DataTable
    ''' <summary>
    ''' One batch number, taken from bRunningNumbers at the start of each RecordChanges call, is
    ''' shared by all entries that call writes.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges when any compared field differs.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Public fields that are not loaded from the table, so callers set them before
    ''' InsertUpdateRecord; they go into every change-history entry.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer

    Public Property Auto() As Int32
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Int32)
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
            ' The Integer is narrowed to Int16, so only values from -32768 to 32767 can be held;
            ' for example, 300 is stored exactly.
            mvarCode = CShort(Value)
        End Set
    End Property

    Public Property Percentage() As Decimal
        Get
            Percentage = mvarPercentage
        End Get
        Set(ByVal Value As Decimal)
            mvarPercentage = Value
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

    ''' <summary>
    ''' Copies row 0, including Auto, into the fields and turns DBNull into 0; rsMain must hold at
    ''' least one row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                mvarAuto = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto")))
                Acno = CDbl(IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno")))
                mvarCode = CShort(IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code")))
                mvarPercentage = CDec(IIf(IsDBNull(.Rows(0).Item("Percentage")), 0, .Rows(0).Item("Percentage")))
                mvarStatus = CShort(IIf(IsDBNull(.Rows(0).Item("status")), 0, .Rows(0).Item("status")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("Percentage") = IIf(Percentage = Decimal.Zero, DBNull.Value, Percentage)
                ' Unlike FillRsGrpBal, Status is written as it stands here, so a status of 0 is
                ' stored as 0, not as DBNull.
                .Rows(0).Item("status") = Status
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Insert appends a new row built from rsMain's columns, and other modes overwrite row 0. Zero
    ''' Acno, Code, Percentage and Status all become DBNull, so a zero status is stored as NULL and
    ''' FillProperties reads it back as 0.
    ''' </summary>
    Private Sub FillRsGrpBal(ByRef UpdateMode As DataUpdateEnum)
        Dim NewRow As DataRow
        Try
            NewRow = rsMain.NewRow
            If UpdateMode = DataUpdateEnum.Insert Then
                NewRow("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                NewRow("Code") = IIf(Code = 0, DBNull.Value, Code)
                NewRow("Percentage") = IIf(Percentage = Decimal.Zero, DBNull.Value, Percentage)
                NewRow("status") = IIf(Status = 0, DBNull.Value, Status)
                rsMain.Rows.Add(NewRow)
            Else
                With rsMain
                    .Rows(0).Item("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                    .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                    .Rows(0).Item("Percentage") = IIf(Percentage = Decimal.Zero, DBNull.Value, Percentage)
                    .Rows(0).Item("status") = IIf(Status = 0, DBNull.Value, Status)
                End With
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByVal pAcNo As Double, ByVal pCode As Int16, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim dProfitSharingAccounts As New dProfitSharingAccounts
        Dim sSQL As String = ""
        Try
            dProfitSharingAccounts = New dProfitSharingAccounts
            rsMain = dProfitSharingAccounts.GetRecord(pAcNo, pCode, sSQL, Nothing)
            ' With no match the properties keep their previous values and False is returned.
            If rsMain.Rows.Count = 0 Then
                GetRecord = False
            Else
                Call FillProperties()
                AccountName = gAccountName(mvarAcno)
                GetRecord = True
            End If
            dProfitSharingAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dProfitSharingAccounts As New dProfitSharingAccounts
        Dim bOk As Boolean
        Try
            dProfitSharingAccounts = New dProfitSharingAccounts
            ' On insert rsMain is replaced by the result of GetRecord(0, 0) so it carries the
            ' columns for the new row; on update it still holds the row last loaded by GetRecord.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecord(0, 0)
            End If
            ' RecordChanges must run before FillRsGrpBal: it compares row 0's loaded values with
            ' the properties, and FillRsGrpBal overwrites those values.
            If UpdateMode = DataUpdateEnum.Update Then
                RecordChanges()
            End If

            Call FillRsGrpBal(UpdateMode)
            bOk = dProfitSharingAccounts.InsertUpdateRecord(rsMain)
            ' Reading row 0 back refreshes every property, Auto included, from what the data layer
            ' left in the row; the insert log below uses this Auto.
            Call FillProperties()

            If UpdateMode = DataUpdateEnum.Insert Then
                ' An insert is logged as a single entry keyed on Auto, whereas updates are logged
                ' per changed field.
                Call ADDChangeHistory(9999, "ProfitSharingAccounts", "Auto", mvarAuto, _
                                        "New Auto " & Auto, Auto, 0, _
                                        CorrectedOpr, CorrectedOpr, 1, CorrectedNode, Auto, _
                                        0, Nothing, Nothing, 0)
            End If
            dProfitSharingAccounts = Nothing
            If bOk = True Then
            End If
            InsertUpdateRecord = bOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim dProfitSharingAccounts As New dProfitSharingAccounts
        Dim rsTemp As New DataTable
        Try
            dProfitSharingAccounts = New dProfitSharingAccounts
            rsTemp = dProfitSharingAccounts.GetList()
            If rsTemp.Rows.Count = 0 Then
                GetList = Nothing
            Else
                GetList = rsTemp
            End If
            dProfitSharingAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    Private Sub RecordChanges()
        Dim dtTime As Object
        Dim vChangeHistory As bChangeHistory
        Try
            ' The working date and batch number are fetched once, so every entry from this call
            ' shares them.
            dtTime = FetchWorkingDate(9999)
            Dim rsTemp = rsMain
            iBatchID = CInt(New bRunningNumbers().NextNumber(RunningNumbersEnum.BatchID))

            vChangeHistory = New bChangeHistory
            ' Each block compares one loaded column with its property and, when they differ, logs
            ' the old and new values with Acno and Auto. For example, if row 0 holds Percentage
            ' 10.5 and the property is 12, only the Percentage block fires and writes one entry
            ' with old 10.5 and new 12.
            If GetDoubleValue(rsMain.Rows(0).Item("AcNo")) <> Acno Then
                bDataChanged = True
                vChangeHistory.AddChanges(9999, iBatchID, "ProfitSharingAccounts", _
                            "AcNo", CStr(GetDoubleValue(rsMain.Rows(0).Item("AcNo"))), _
                            "Old AcNo : " & GetDoubleValue(rsMain.Rows(0).Item("AcNo")), Acno, _
                            "New AcNo: " & Acno, Acno, 0, _
                            dtTime, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, _
                            Auto, 0, Nothing, Nothing)
            End If
            ' The code column is read as a Double and compared with the Integer Code, so 5 in the
            ' table matches Code 5 and nothing is logged.
            If GetDoubleValue(rsMain.Rows(0).Item("code")) <> Code Then
                bDataChanged = True
                vChangeHistory.AddChanges(9999, iBatchID, "ProfitSharingAccounts", _
                            "code", CStr(GetDoubleValue(rsMain.Rows(0).Item("code"))), _
                            "Old code : " & GetDoubleValue(rsMain.Rows(0).Item("code")), Code, _
                            "New code: " & Code, Acno, 0, _
                            dtTime, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, _
                            Auto, 0, Nothing, Nothing)
            End If
            If GetDecimalValue(rsMain.Rows(0).Item("Percentage")) <> Percentage Then
                bDataChanged = True
                vChangeHistory.AddChanges(9999, iBatchID, "ProfitSharingAccounts", _
                            "Percentage", CStr(GetDecimalValue(rsMain.Rows(0).Item("Percentage"))), _
                            "Old Percentage : " & GetDecimalValue(rsMain.Rows(0).Item("Percentage")), Percentage, _
                            "New Percentage: " & Percentage, Acno, 0, _
                            dtTime, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, _
                            Auto, 0, Nothing, Nothing)
            End If
            If GetShortValue(rsMain.Rows(0).Item("Status")) <> Status Then
                bDataChanged = True
                vChangeHistory.AddChanges(9999, iBatchID, "ProfitSharingAccounts", _
                            "Status", CStr(GetShortValue(rsMain.Rows(0).Item("Status"))), _
                            "Old Status : " & GetShortValue(rsMain.Rows(0).Item("Status")), Status, _
                            "New Status: " & Status, Acno, 0, _
                            dtTime, CorrectedOpr, CorrectedOpr, 1, CorrectedNode, DBNull.Value, _
                            Auto, 0, Nothing, Nothing)
            End If

            ' Clears only the local alias; rsMain still refers to the table.
            rsTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try
    End Sub

    Public Function DeleteRecord(ByVal pAcNo As String) As Boolean
        Dim dProfitSharingAccounts As New dProfitSharingAccounts
        Try
            DeleteRecord = dProfitSharingAccounts.DeleteRecord(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        End Try
    End Function

    Public Function GetProfitSharingCodeList(ByVal code As Integer) As DataTable
        Dim dProfitSharingAccounts As New dProfitSharingAccounts
        Dim rsTemp As New DataTable
        Try
            dProfitSharingAccounts = New dProfitSharingAccounts
            rsTemp = dProfitSharingAccounts.GetProfitSharingCodeList(code)
            ' No matching codes yields Nothing rather than an empty table.
            If rsTemp.Rows.Count = 0 Then
                GetProfitSharingCodeList = Nothing
            Else
                GetProfitSharingCodeList = rsTemp
            End If
            dProfitSharingAccounts = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetProfitSharingCodeList", g_modName)
        End Try
    End Function

End Class
