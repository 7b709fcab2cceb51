''' <summary>
''' Reads, saves and totals bullion holding transactions in the BullionTrans table. GetRecord
''' fetches rows by Auto, narrowed by TrnDate only when a date is given, or runs a caller-supplied
''' query instead. InsertUpdateRecord numbers newly added rows before handing the table to
''' UpdateDataTable. GetStockValue returns the net quantity for one DPID, client and type.
''' </summary>
Public Class dBullionTrans
    Inherits DataCommon
    Const TableName As String = "BullionTrans"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBullionTrans"

    Public Function GetRecord(ByVal pAuto As Integer, ByVal mTrnDate As Object, Optional ByVal strSQL As String = "") As DataTable
        Try
            Dim sSql As String
            If Not IsNothing(strSQL) AndAlso strSQL <> "" Then
                sSql = strSQL
            Else
                sSql = GetSelectQuery(TableName) & " where Auto = " & pAuto & _
                    IIf(IsNothing(mTrnDate), "", " and TrnDate ='" & GetDateStringForSQL(mTrnDate, False) & "'")
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nAuto As Integer
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    If nAuto = 0 Then
                        ' The next number is fetched once, on the first added row, and later added
                        ' rows count on from it. Three new rows with a next number of 41 get 41,
                        ' 42 and 43, while modified rows keep their Auto.
                        nAuto = GetNextAutoNo(TableName)
                    End If
                    row("Auto") = nAuto
                    nAuto = nAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetStockValue(ByVal pDPID As String, _
                                  ByVal pClientId As Double, _
                                  ByVal pType As Short) As Double
        Try
            ' Credits count only once authorised, but debits count when Authorised is null, 0 or
            ' 1. Rows matching neither case give NULL, which Sum skips. Authorised credits of 10
            ' and a pending debit of 3 net to 7.
            Return ExecuteScalar("Select Sum(Case when CrDr = 1 And Authorised = 1 then Quantity when crdr = 2 and " & GetIsNullForSQL & _
                                 "(Authorised,0) in (0,1) then Quantity * -1 end) From BullionTrans where DPID = '" & Replace(pDPID, "'", "''") & _
                                  "' and ClientId = " & pClientId & " and Type = " & pType & " ", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class
