' Loads, edits and saves one tax location record through the dTaxLocation data class, and logs its
' changes to change history. GetRecord fills the shared DataTable rsMain and copies its first row
' into the Code, Descr and CommCode properties. InsertUpdateRecord writes those properties back
' into rsMain and hands the table to the data class. For an update, the row loaded earlier still
' holds the stored values, so RecordChanges can log old against new before FillRs overwrites them.
' That is why GetRecord should run before an update.
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bTaxLocation
    Inherits BusinessCommon
    Private mvarCode As Integer
    Private mvarDescr As String
    Private mvarCommCode As String
    Private iBatchID As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' The three Corrected fields are set by the caller and are passed to every change history
    ''' entry as operator, node and branch.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Holds the rows returned by the data class. Both FillProperties and FillRs read or write only
    ''' its first row.
    ''' </summary>
    Private rsMain As DataTable

    Const gModuleName As String = "CBSPROC.bTaxLocation"

   Public Property Code() As Integer
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
        Get
            Code = mvarCode
        End Get
    End Property

    Public Property Descr() As String
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
        Get
            Descr = mvarDescr
        End Get
    End Property

    Public Property CommCode() As String
        Set(ByVal Value As String)
            mvarCommCode = Value
        End Set
        Get
            CommCode = mvarCommCode
        End Get
    End Property

    Private Sub FillProperties()
        Try

            With rsMain

                ' A database null maps to 0 for Code and to an empty string for Descr.
                Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))

                Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))

                CommCode = IIf(IsDBNull(.Rows(0)("CommCode")), 0, .Rows(0)("CommCode"))


            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillProperties", gModuleName))
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain

                ' A row marked deleted has no writable values, so its items are left untouched.
                If .Rows(0).RowState <> DataRowState.Deleted Then
                    .Rows(0).Item("Code") = Code
                    ' An empty Descr or CommCode is stored as a database null, which reverses the
                    ' empty-string mapping in FillProperties.
                    .Rows(0).Item("Descr") = IIf(Descr = "", System.DBNull.Value, Descr)
                    .Rows(0).Item("CommCode") = IIf(CommCode = "", System.DBNull.Value, CommCode)
                End If

            End With
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillRs", gModuleName))
        End Try
    End Sub

   Public Function GetRecord(pCode As Integer) As Boolean
        GetRecord = False

        Try
            Dim oData As New dTaxLocation

            ' The returned table is kept even when it is empty, so InsertUpdateRecord can use it
            ' afterwards.
            rsMain = oData.GetRecord(pCode, "")

            If Not (rsMain Is Nothing) AndAlso rsMain.Rows.Count <> 0 Then

                FillProperties()
                GetRecord = True
            End If

            oData = Nothing

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", gModuleName))

        End Try
    End Function

public    Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        InsertUpdateRecord = False
        Dim oData As dTaxLocation

        Try
            oData = New dTaxLocation

            ' When nothing is loaded, a lookup of code 0 is used to give rsMain its content before
            ' a row is added or filled.
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)

            ' This must run before FillRs, while rsMain still holds the stored values, or no
            ' differences would be found.
            If UpdateMode = DataUpdateEnum.Update Then Call RecordChanges()

            FillRs()

            InsertUpdateRecord = oData.InsertUpdateRecord(rsMain)

            ' Copies the row back into the properties after the save, so they reflect what the
            ' data class left in rsMain.
            FillProperties()

            'Changes
            If UpdateMode = DataUpdateEnum.Insert Then
                ' A branch of 0 is replaced by 9999 before logging. For example,
                ' CorrectedBranchCode 0 gives a history entry on branch 9999.
                If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
                ADDChangeHistory(CorrectedBranchCode, "TaxLocation", "Code", CStr(Code), "New Code " & CStr(Code), Code, 0, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), Code, 0, Nothing, Nothing, 0)
            End If

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", gModuleName))
        Finally
            oData = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim objData As dTaxLocation
        Try
            objData = New dTaxLocation

            GetList = objData.GetList()
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetList", gModuleName))
        Finally
            objData = Nothing
        End Try
    End Function
    Private Sub RecordChanges()
        Try
            Dim dDate As Object

            'Changes
            If CorrectedBranchCode = 0 Then CorrectedBranchCode = 9999
            dDate = FetchWorkingDate(CorrectedBranchCode)
            ' Each field change from this save shares this one batch number.
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            With rsMain
                With New bChangeHistory()

                    ' Code is compared as an integer, while Descr and CommCode are compared as
                    ' trimmed strings.
                    If GetIntegerValue(rsMain.Rows(0)("Code")) <> Code Then
                        bDataChanged = True
                        .AddChanges(CorrectedBranchCode, iBatchID, "TaxLocation", "Code", CStr(GetIntegerValue(rsMain.Rows(0)("Code"))), "Old Code : " & CStr(GetIntegerValue(rsMain.Rows(0)("Code"))), CStr(Code), "New Code: " & CStr(Code), Code, 0, dDate, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                    ' Appending "" turns a Nothing property into an empty string. Because both
                    ' sides are trimmed, stored "North " against "North" logs nothing, and no
                    ' entry is written.
                    If rsMain.Rows(0)("Descr").ToString.Trim <> CStr(Descr & "").Trim Then
                        bDataChanged = True
                        .AddChanges(CorrectedBranchCode, iBatchID, "TaxLocation", "Descr", CStr(rsMain.Rows(0)("Descr").ToString.Trim), "Old Descr : " & CStr(rsMain.Rows(0)("Descr").ToString.Trim), CStr(Descr & "").Trim, "New Descr: " & CStr(Descr & "").Trim, Code, 0, dDate, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                    If rsMain.Rows(0)("CommCode").ToString.Trim <> CStr(CommCode & "").Trim Then
                        bDataChanged = True
                        .AddChanges(CorrectedBranchCode, iBatchID, "TaxLocation", "CommCode", CStr(rsMain.Rows(0)("CommCode").ToString.Trim), "Old CommCode : " & CStr(rsMain.Rows(0)("CommCode").ToString.Trim), CStr(CommCode & "").Trim, "New CommCode: " & CStr(CommCode & "").Trim, Code, 0, dDate, CorrectedOpr, CorrectedOpr, 1, CShort(CorrectedNode), System.DBNull.Value, Code, 0, Nothing, Nothing)
                    End If
                End With

            End With

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "RecordChanges", gModuleName))
        End Try
    End Sub


End Class
