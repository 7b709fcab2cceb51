' Reads, saves and searches loose cheque book records in the LooseChequeBook table.
' InsertUpdateRecord numbers new rows from GetNextAutoNo before handing the table to
' UpdateDataTable, and GetRecordForMarking finds the authorised book whose page range holds a
' given cheque number.
Imports System.Data
Public Class dLooseChequeBook
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLooseChequeBook"
    Protected Const TableName As String = "LooseChequeBook"

    Public Function GetRecord(ByVal pAutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            GetRecord = OpenDataTable(If(IsNothing(sQuery), "Select " & dbHelper.GetFieldNames(TableName) & " From LooseChequeBook Where Auto = " & pAutoNo, CStr(sQuery)), TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim lgNextAuto As Double
            Dim lrRow As DataRow

            ' Only Added rows get numbers, in row order, counting up from the starting value: if
            ' 50 is returned and there are two new rows, they get 50 and 51, while modified rows
            ' keep their auto.
            lgNextAuto = GetNextAutoNo(TableName)

            For Each lrRow In rs.Rows
                If lrRow.RowState = DataRowState.Added Then
                    lrRow.Item("auto") = lgNextAuto
                    lgNextAuto += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordForMarking(ByVal pBranchId As Integer, ByVal pChequeNumber As Integer, ByVal pChequeAlpha As String) As DataTable
        'Get Cheque No for Marking Realised/Unrealised Cheques
        Dim sQuery As String
        Try
            ' A book covers StartPage through StartPage+Pages-1, so StartPage 101 with Pages 25
            ' matches cheques 101 to 125 but not 126; a null Status is read as 0, so it still
            ' passes the <>9 test.
            sQuery = "Select " & dbHelper.GetFieldNames(TableName) & " From LooseChequeBook Where BranchCode=" & pBranchId & _
                " And " & pChequeNumber & " Between StartPage And (StartPage+Pages-1) And Authorised=1 And " & _
                GetIsNullForSQL() & "(Status,0)<>9"
            ' Nothing or a blank series adds no series filter; otherwise the trimmed, upper-cased
            ' text has its quotes doubled and is matched against UPPER(Series), so " ab " matches
            ' "AB".
            If (pChequeAlpha & "").Trim <> "" Then
                sQuery += " and UPPER(Series)='" + (pChequeAlpha & "").Trim.ToUpper.Replace("'", "''") + "' "
            End If
            GetRecordForMarking = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordForMarking", gModuleName, True)
        End Try
    End Function

End Class
