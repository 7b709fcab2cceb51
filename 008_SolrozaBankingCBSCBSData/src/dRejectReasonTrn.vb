''' <summary>
''' Reads rejection reason transaction rows by their ReasonAuto key and saves a caller-edited
''' DataTable of them. On Oracle, each added row first gets REASONAUTO from the SEQ_RejectReasonTrn
''' sequence; on other databases the key is left as the row holds it. Saving goes through
''' UpdateDataTable, and errors are rethrown wrapped by LANVOVEXError.
''' </summary>
Public Class dRejectReasonTrn : Inherits DataCommon

  Private Const TableName As String = "RejectReasonTrn"
  Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRejectReasonTrn"

  Public Function GetRecord(ByVal ReasonAuto As Integer) As DataTable
    Dim rsTemp As DataTable = Nothing
    Dim sSQl As String
    Try
      sSQl = "SELECT * FROM  RejectReasonTrn" & _
              " WHERE ReasonAuto = " & ReasonAuto
      rsTemp = Me.OpenDataTable(sSQl, TableName)
      GetRecord = rsTemp
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
    End Try
  End Function


  Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean
    Try
      If Me.DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
        For Each row As DataRow In dt.Rows
          If row.RowState = DataRowState.Added Then
            row.Item("REASONAUTO") = Me.GetNextSequenceValue("SEQ_RejectReasonTrn")
          End If
        Next
      End If
      InsertUpdateRecord = Me.UpdateDataTable(dt)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
    End Try
  End Function
End Class
