' Reads and saves rows of the IBITDetails table and answers yes/no questions about it and its link
' to the ibit table. Each method builds its SQL as a string and passes it to OpenDataTable or
' UpdateDataTable, both inherited from DataCommon. Any exception is rethrown through
' LANVOVEXError, tagged with the method name and gModuleName. Rows whose status is 9 are left out
' by GetRecord and IsAcNoExisting, while the list methods filter on status 1 or on status 0/null
' instead.
Imports Solroza.Banking.CBS.Enums

Public Class dIBITDetails
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region "Constants"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData" & "." & "dIBITDetails"
    Protected Const TableName As String = "IBITDetails"
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Looks up one row by Code unless the caller passes a ready-made query. A null status is
    ''' treated as 0, so a row with no status is still returned.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Integer, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Try
            Dim iQuery As String

            If IsNothing(sQuery) Then
                iQuery = dbHelper.GetSelectQuery(TableName)
                iQuery = iQuery & " where Code = " & Code
                iQuery = iQuery & " and " & GetIsNullForSQL() & "(status,0) <> 9 "
            Else
                ' A caller-supplied query replaces the built one completely, so the Code argument
                ' is ignored in this case.
                iQuery = sQuery
            End If

            Return OpenDataTable(iQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetList(Optional ByRef ListType As Object = Nothing, Optional ByVal pCurrency As String = "") As System.Data.DataTable
        Try
            Dim rs As DataTable
            Dim sQuery As String
            ' Joins each detail row to its account and GL entry through acno. This keeps only rows
            ' whose GL accountnature is 11, and the currency comes from the Accounts side.
            sQuery = "Select b.Code,b.Description,A.CurrencyCode" & _
                     " From IBITDetails b, Accounts a, GLPL g" & _
                     " where g.acno=b.acno and g.accountnature=" & 11 & " and b.acno=a.acno "

            ' With ListType 1 or 2 the list is narrowed to that type with status 1. Any other
            ' non-null value, for example 3, adds no type or status filter at all.
            If Not IsNothing(ListType) Then
                If Val(ListType) = 1 Then
                    sQuery = sQuery & " and b.type=1 and " & GetIsNullForSQL() & "(b.status,0)=1"
                ElseIf Val(ListType) = 2 Then
                    sQuery = sQuery & " and b.type=2 and " & GetIsNullForSQL() & "(b.status,0)=1"
                End If
            End If
            If IsNothing(ListType) Then
                sQuery = sQuery & " and " & GetIsNullForSQL() & "(b.Status,0)=1"
            End If
            ' Currency matching ignores case and padding. For example " usd " becomes 'USD', and a
            ' quote such as o'x is doubled to 'O''X' so it stays inside the SQL literal.
            If (pCurrency & "").Trim <> "" Then
                sQuery = sQuery & " and UPPER(a.CurrencyCode)='" & (pCurrency & "").Trim.ToUpper.Replace("'", "''") & "' "
            End If
            sQuery = sQuery & " order by b.code"
            rs = OpenDataTable(sQuery, TableName, True)
            ' Callers get Nothing rather than an empty table, so they must test for Nothing before
            ' reading Rows.
            If rs.Rows.Count > 0 Then
                Return rs
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function SaveAll()
        Return Nothing
    End Function
    ''' <summary>
    ''' Reports whether a non-status-9 detail row uses the given account number. It confirms the
    ''' match by comparing the first returned Acno with pAcno.
    ''' </summary>
    Public Function IsAcNoExisting(ByVal pAcno As Double) As Boolean
        Dim iQuery As String
        Dim rsTemp As DataTable
        Try
            iQuery = " Select acno from IBITDetails where acno = " & pAcno
            iQuery = iQuery & " and (" & GetIsNullForSQL() & "(status,0) <> 9) "
            rsTemp = OpenDataTable(iQuery, TableName, True)

            If rsTemp Is Nothing Then Return False
            If rsTemp.Rows.Count <= 0 Then Return False
            If rsTemp.Rows(0).Item("Acno") = pAcno Then Return True
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAcNoExisting", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows whose status is null or 0, and returns Nothing when none exist.
    ''' </summary>
    Public Function GetUnAuthorisedList() As DataTable
        Try
            Dim iQuery As String
            Dim rsTemp As DataTable
            iQuery = dbHelper.GetSelectQuery(TableName)
            iQuery = iQuery & " where (status is null or status = 0)"
            rsTemp = OpenDataTable(iQuery, TableName, True)
            If rsTemp Is Nothing Then Return Nothing
            If rsTemp.Rows.Count <= 0 Then Return Nothing
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only status 1 rows are returned here. Because status is compared directly, a null status
    ''' does not match, unlike GetRecord.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal pAcno As Double) As DataTable
        Try
            Dim iQuery As String
            Dim rsTemp As DataTable
            iQuery = dbHelper.GetSelectQuery(TableName)
            iQuery = iQuery & " where acno = " & pAcno

            iQuery = iQuery & " and status = 1 "
            rsTemp = OpenDataTable(iQuery, TableName, True)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows in the ibit table that refer to this code. A null or zero count gives False.
    ''' </summary>
    Public Function CheckCodeExistInIBIT(ByVal pIBITCode As Integer) As Boolean
        Try
            Dim iQuery As String
            Dim rsTemp As DataTable
            iQuery = " Select Count(*) From ibit where ibitcode = " & pIBITCode

            rsTemp = OpenDataTable(iQuery, TableName, True)

            If rsTemp.Rows.Count > 0 Then
                If IsDBNull(rsTemp.Rows(0).Item(0)) = True Then
                    Return False
                End If
                If Val(rsTemp.Rows(0).Item(0)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCodeExistInIBIT", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Checks whether ibit already holds a row with this ibitno under the given detail code. The
    ''' join through IBITDetails means ibit rows whose code has no detail row are not counted.
    ''' </summary>
    Public Function CheckLastNumberAlreadyUsed(ByVal pIBITCode As Integer, ByVal pLastNumber As Integer) As Boolean
        Try
            Dim iQuery As String
            Dim rsTemp As DataTable
            iQuery = "select count(*) from ibit i,IBITDetails ib where i.ibitcode = ib.code and i.ibitno = " & pLastNumber & " and ib.code = " & pIBITCode

            rsTemp = OpenDataTable(iQuery, TableName, True)

            If rsTemp.Rows.Count > 0 Then
                If IsDBNull(rsTemp.Rows(0).Item(0)) = True Then
                    Return False
                ElseIf Val(rsTemp.Rows(0).Item(0)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckLastNumberAlreadyUsed", gModuleName, True)
        End Try
    End Function
#End Region

End Class
