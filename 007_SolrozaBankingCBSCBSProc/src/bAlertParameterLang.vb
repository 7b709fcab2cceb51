' Maintains a record made of a short Code and a Descr text, loaded and saved through
' CBSData.dAlertParameterLang, and logs change history when it is saved. GetRecord fills rsMain
' and the properties from row 0. InsertUpdateRecord writes the properties back with FillRs, passes
' the table to the data layer and, on success, re-reads the properties from it. An update with a
' different description is logged through bChangeHistory under a new batch number before the row
' is overwritten, and an insert is logged through ADDChangeHistory after the save.
Option Strict On

Imports Solroza.Banking.CBS.Enums

Public Class bAlertParameterLang
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bAlertParameterLang"

    Private mvarCode As Short
    Private mvarDescr As String
    Private rsMain As DataTable
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True once a description change has been logged in InsertUpdateRecord.
    ''' </summary>
    Dim bDataChanged As Boolean
    ''' <summary>
    ''' Passed into both history calls, so set these before InsertUpdateRecord; CorrectedNode is
    ''' narrowed to Short there, so a value above 32767 throws an overflow.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs a row 0; a null Code reads as 0 and a null Descr as an empty string.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            Code = CShort(IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code")))
            Descr = CStr(IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr")))
        End With
    End Sub
    Private Sub FillRs()
        With rsMain
            .Rows(0)("Code") = Code
            .Rows(0)("Descr") = Descr
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when a row is found; sQuery and dt go straight to the data layer, and
    ''' rsMain is replaced even when the result is empty.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Short, Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim newdAlertParameterLang As New CBSData.dAlertParameterLang
            rsMain = newdAlertParameterLang.GetRecord(Code, sQuery, dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
            newdAlertParameterLang = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try


    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim r As Boolean
        Dim NewdAlertParameterLang As CBSData.dAlertParameterLang


        Dim inum As Integer
        Try
            NewdAlertParameterLang = New CBSData.dAlertParameterLang

            ' With nothing loaded, GetRecord with code -9 gives rsMain its table from the data
            ' layer so the steps below have one to work on.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(CShort(-9))
            End If

            Dim dr As DataRow

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Clearing first makes the new row row 0, the only row FillRs writes.
                rsMain.Rows.Clear()
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            '.............CHANGE HISTORY CODE
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                ' Compared trimmed and upper-cased, so " Low " against "LOW" counts as no change
                ' and nothing is logged; concatenating with an empty string turns a Nothing Descr
                ' into "" before Trim.
                If rsMain.Rows(0)("Descr").ToString.Trim.ToUpper <> String.Concat(Descr, "").Trim.ToUpper Then
                    Dim newbRunningNumber As New bRunningNumbers
                    Dim txnDate As Object
                    inum = CInt(newbRunningNumber.NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID))
                    '..FIND MODULE WORKING DATE AND COLLECT IT INTO txnDate
                    txnDate = FetchWorkingDate(9999)
                    Dim bChange As New bChangeHistory
                    bDataChanged = True
                    ' Must run before FillRs, since row 0 still holds the old description that
                    ' goes into the history entry.
                    bChange.AddChanges(9999, inum, "AlertParameterLang", "Descr", rsMain.Rows(0)("Descr").ToString.Trim, String.Concat("Old Descr : ", rsMain.Rows(0)("Descr").ToString.Trim), String.Concat(Descr, "").Trim, String.Concat("New Descr: ", String.Concat(Descr, "").Trim), Code, 0, txnDate, CorrectedOpr, CorrectedOpr, 1, CType(CorrectedNode, Short), DBNull.Value, Code, 0.0#, Nothing, Nothing)
                End If
            End If

            FillRs()
            r = NewdAlertParameterLang.InsertUpdateRecord(rsMain)
            NewdAlertParameterLang = Nothing
            If r Then
                FillProperties()
            End If
            'Add History

            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Logged with the Code as it stands after the save.
                ADDChangeHistory(9999, "AlertParameterLang", "Code", CStr(Code), String.Concat("New Code ", CStr(Code)), Code, 0, CorrectedOpr, CorrectedOpr, 1, CType(CorrectedNode, Short), Code, 0.0#, Nothing, Nothing, 0)
            End If
            InsertUpdateRecord = r
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            NewdAlertParameterLang = Nothing
        End Try

    End Function


    Public Function GetList(Optional ByVal Code As Short = 0) As DataTable

        Dim dsorterNew As CBSData.dAlertParameterLang
        Dim rs As DataTable
        Try
            dsorterNew = New CBSData.dAlertParameterLang
            rs = dsorterNew.GetList(Code)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            dsorterNew = Nothing
            rs = Nothing
        End Try
    End Function


End Class
