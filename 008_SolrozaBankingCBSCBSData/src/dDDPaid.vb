''' <summary>
''' Reads and saves DDPaid rows. The lookups find rows by instrument number, together with an
''' account number or a remitting branch code and an alpha code, and the saves go through
''' UpdateDataTable. Each lookup accepts a ready-made sQuery that replaces the built query when it
''' is not blank.
''' </summary>
Public Class dDDPaid
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDDPaid"
    Protected Const TableName As String = "DDPaid"
    Public Function GetRecord(ByRef AcNo As Double, ByRef AlphaCode As String, ByRef InstrumentNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim pSQLString As String
            If sQuery.Trim = "" Then
                ' Matches on acno, on the upper-cased alphacode and on instrumentnumber. The
                ' AlphaCode is not trimmed here, so stray spaces take part in the match.
                pSQLString = dbHelper.GetSelectQuery("ddpaid") & " where acno=" & AcNo & " and UPPER(alphacode)='" & AlphaCode.ToUpper.ToUpper.Replace("'", "''") & "' and instrumentnumber=" & InstrumentNo
            Else
                pSQLString = sQuery
            End If
            Return OpenDataTable(pSQLString, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordForDDNo(ByVal lgRemitBr As Integer, ByVal AlphaCode As String, ByVal InstrumentNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim pSQLString As String
            If sQuery.Trim = "" Then
                ' Finds a row by its alpha code and instrument number within one remitting branch.
                ' No account number is used in this lookup.
                pSQLString = dbHelper.GetSelectQuery("ddpaid") & " where UPPER(alphacode)='" & AlphaCode.Trim.ToUpper.Replace("'", "''") & "' and instrumentnumber=" & InstrumentNo & " and remitbranchcode=" & lgRemitBr
            Else
                pSQLString = sQuery
            End If
            Return OpenDataTable(pSQLString, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForDDNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves the table as it is. Unlike the stock classes, no Auto numbers are assigned to added
    ''' rows before the update.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordbyInstNo(ByVal AcNo As Double, ByVal InstrumentNo As Integer, Optional ByVal AlphaCode As String = "", Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim pSQLString As String
            If sQuery.Trim = "" Then
                ' A blank AlphaCode drops the alphacode filter, so every row with that account and
                ' instrument number is returned, whatever its series.
                If AlphaCode.Trim <> "" Then
                    pSQLString = dbHelper.GetSelectQuery("ddpaid") & " where acno=" & AcNo & " and UPPER(alphacode)='" & AlphaCode.ToUpper.ToUpper.Replace("'", "''") & "' and instrumentnumber=" & InstrumentNo
                Else
                    pSQLString = dbHelper.GetSelectQuery("ddpaid") & " where acno=" & AcNo & " and instrumentnumber=" & InstrumentNo
                End If
            Else
                pSQLString = sQuery
            End If
            Return OpenDataTable(pSQLString, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordbyInstNo", gModuleName, True)
        End Try
    End Function
End Class
