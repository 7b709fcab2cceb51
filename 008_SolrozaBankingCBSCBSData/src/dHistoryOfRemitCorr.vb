' Stores and queries HistoryOfRemitCorr rows, each tied to a transaction date, an instrument alpha
' and number, an account, a SubTrCode such as DD or BC, and authorised and status columns. Every
' read in this class ignores rows whose Status is 9. InsertUpdateRecord numbers new rows before
' saving through UpdateDataTable. The two existence checks tell a caller whether an unauthorised
' entry already exists for the same instrument on the same date. GetUnAuthorisedList shows a
' branch's pending entries with the operator's alpha code.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums


Public Class dHistoryOfRemitCorr
    Inherits DataCommon

#Region " Private constants..."

    Private Const TableName As String = "HistoryOfRemitCorr"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dHistoryOfRemitCorr"
#End Region

#Region " Public function to get and insert a record..."
    ''' <summary>
    ''' Gets a particular record of the table HistoryOfRemitCorr as per the given condition.
    ''' </summary>
    ''' <param name="pAutoNo">Primary Key filed.</param>
    ''' <returns>On success function returns a DataTable containing the desired record, else throws an Exception.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' Because rows with Status 9 are filtered out, such an AutoNo reads as not found.
            strSQLQuery = dbHelper.GetSelectQuery(TableName) & " WHERE AutoNo=" & pAutoNo & " AND Status <> 9"

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

        Return rs

    End Function

    ''' <summary>
    ''' Inserts or updates record(s) in the table(s) DataTable.
    ''' </summary>
    ''' <param name="dt">A DataTable that is to be inserted or updated.</param>
    ''' <returns>On success the function returns a True after successful insert or update or false.</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function InsertUpdateRecord(ByVal dt As DataTable) As Boolean

        Dim blnRetValue As Boolean = False
        Dim autono As Integer
        Dim dr As DataRow
        Try

            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' GetNextAutoNo is called only when the first Added row is met, and later
                    ' added rows take one more each. For example, a next number of 120 with two
                    ' new rows gives 120 and 121. A table with no added rows never queries it.
                    If autono = 0 Then
                        autono = GetNextAutoNo(TableName, "AutoNo")
                    Else
                        autono = autono + 1
                    End If
                    dr.Item("AutoNo") = autono
                End If
            Next

            blnRetValue = UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

        Return blnRetValue

    End Function
#End Region

    Public Function UnAuthoRecordExistsForDD(ByVal pTrnDate As Date, ByVal pInstAlpha As String, ByVal pInstNo As Integer) As Boolean

        Dim blnRetValue As Boolean = False
        Dim oResult As Object
        Dim strSQLQuery As String

        Try

            ' The date text comes from GetDateStringForSQL. The input alpha is trimmed and
            ' upper-cased and compared with UPPER(InstAlpha), so the match ignores case. Only rows
            ' with Authorised 0, Status other than 9 and SubTrCode DD are counted.
            strSQLQuery = "SELECT COUNT(*) FROM HistoryOfRemitCorr WHERE TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' AND " & _
                "UPPER(InstAlpha)='" & pInstAlpha.Trim.ToUpper.Replace("'", "''") & "' AND InstNo=" & pInstNo & " AND UPPER(SubTrCode)='DD' " & _
                "AND Status <> 9 AND Authorised=0"

            oResult = ExecuteScalar(strSQLQuery, True)

            ' A DBNull result leaves the answer False; otherwise any count above zero means a
            ' matching pending entry exists.
            If Not IsDBNull(oResult) Then
                If CInt(oResult) > 0 Then
                    blnRetValue = True
                End If
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UnAuthoRecordExistsForDD", gModuleName, True)
        End Try

        UnAuthoRecordExistsForDD = blnRetValue

    End Function


    Public Function UnAuthoRecordExistsForBC(ByVal pTrnDate As Date, ByVal pInstNo As Integer, ByVal pAcNo As Long) As Boolean

        Dim blnRetValue As Boolean = False
        Dim oResult As Object
        Dim strSQLQuery As String

        Try

            ' BC entries are matched on account number and instrument number instead of instrument
            ' alpha, and otherwise use the same date, status and Authorised rules as the DD check.
            strSQLQuery = "SELECT COUNT(*) FROM HistoryOfRemitCorr WHERE TrnDate='" & GetDateStringForSQL(pTrnDate, False) & "' AND " & _
                "InstNo=" & pInstNo & " AND AcNo=" & pAcNo & " AND UPPER(SubTrCode)='BC' " & _
                "AND Status <> 9 AND Authorised=0"

            oResult = ExecuteScalar(strSQLQuery, True)

            If Not IsDBNull(oResult) Then
                If CInt(oResult) > 0 Then
                    blnRetValue = True
                End If
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "UnAuthoRecordExistsForDD", gModuleName, True)
        End Try

        UnAuthoRecordExistsForBC = blnRetValue

    End Function

    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer) As DataTable

        Dim rs As DataTable = Nothing
        Dim strSQLQuery As String

        Try

            ' The LEFT OUTER JOIN keeps entries whose EntryOpr has no Users row, with Opr then
            ' NULL. Only Authorised 0 rows of pBranchCode with Status other than 9 are returned.
            strSQLQuery = "SELECT a.AutoNo,a.InstAlpha,a.InstNo,a.SubTrCode,u.AlphaCode AS Opr," & _
                "EntryNode FROM HistoryOfRemitCorr a LEFT OUTER JOIN Users u ON a.EntryOpr=u.Code WHERE " & _
                "a.BranchCode=" & pBranchCode & " AND a.Status <> 9 AND a.Authorised=0"

            rs = OpenDataTable(strSQLQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try

        Return rs

    End Function

End Class

''--------------------------------------------------------------------------------------------------
