' Reads and saves NPA sub codes in npasubcodemst, each keyed by an NPA code and a sub code.
' GetRecord fetches one sub code, GetList returns all of them or those of one NPA code in auto
' order, and GetNextSubCode proposes the next number within an NPA code. InsertUpdateRecord gives
' added rows their numbers before saving the table.
Option Strict On
Option Explicit On 

Imports Solroza.Banking.CBS.iCBSEnums.GeneralEnums


Public Class dNPASubCode
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dNPASubCode"
    Protected Const TableName As String = "npasubcodemst"

    Public Function GetRecord(ByVal npaCode As Integer, ByVal npaSubCode As Integer _
        , Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim SSQL As String

            ' A supplied query is used only if it holds more than whitespace; otherwise the select
            ' filters on both NPA code and sub code.
            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                SSQL = dbHelper.GetSelectQuery(TableName) _
                    & " where NpaCode = " & npaCode & " and NpaSubcode = " & npaSubCode
            Else
                SSQL = sQuery
            End If

            Return OpenDataTable(SSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iAuto As Integer
            iAuto = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = iAuto
                    ' The sub code of a new row is set to the same value as its auto, so with a
                    ' start of 7 and two added rows the rows get sub codes 7 and 8 whatever their
                    ' NPA code.
                    dr("NPASubCode") = iAuto
                    iAuto = iAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function



    Public Function GetList(Optional ByVal iNpaCode As Short = 0) As System.Data.DataTable
        Dim SSQL As String = ""
        Try

            SSQL = dbHelper.GetSelectQuery(TableName)
            ' Only a positive NPA code filters; 0 or a negative value lists every sub code.
            If iNpaCode > 0 Then
                SSQL = SSQL & " where NPACode=" & iNpaCode
            End If
            SSQL = SSQL & " order by auto"
            Return OpenDataTable(SSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function GetNextSubCode(ByVal npaCode As Short) As Integer
        Try
            Dim intNextNo As Integer
            intNextNo = 0

            Dim SSQL As String
            Dim objRes As Object

            SSQL = "SELECT MAX(NpaSubCode) FROM npasubcodemst where npacode=" & npaCode

            objRes = ExecuteScalar(SSQL, True)
            ' MAX returns null when the NPA code has no sub codes yet, leaving the value at 0 so
            ' the first sub code is 1; with a highest sub code of 4 the result is 5.
            If Not IsDBNull(objRes) Then intNextNo = CInt(objRes)

            intNextNo = intNextNo + 1
            GetNextSubCode = intNextNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSubCode", gModuleName, True)
        End Try
    End Function

End Class
