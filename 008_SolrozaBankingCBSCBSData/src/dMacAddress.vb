Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.CBSUserRightsEnums
Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Looks up machine registrations by MAC address, client IP and computer name.
''' </summary>
Public Class dMacAddress : Inherits DataCommon
    Private Const TableName As String = "MacAddress"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMacAddress"
    '------------------------------------------------------------------------------------------------
    'Procedure GetRecord ()
    'Description : gets Mac addresses
    'Parameters  : Integer  :  Auto number of the record
    'Returns     : Datatable
    '------------------------------------------------------------------------------------------------
    Public Function GetRecord(ByVal intMacAuto As Integer) As DataTable
        Try
            Dim sSQL As String
            ' A missing Auto value returns an empty table.
            sSQL = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & intMacAuto
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function


    '------------------------------------------------------------------------------------------------
    'Procedure GetRecord ()
    'Description : gets records for a particular Mac address
    'Parameters  : String   :  MacAddress variable
    '               String  : String to pass Client IP 
    '               String  : String to pass Computer Namae
    'Returns     :  Datatable
    '------------------------------------------------------------------------------------------------
    Public Function GetRecord(ByVal MacAdd As String, ByVal ClientIP As String, ByVal CompName As String) As DataTable

        Dim sSQL As String
        Try
            ' MAC and computer name are compared upper-cased on both sides, while the IP must
            ' match exactly after trimming. Quotes are doubled, and arguments passed as Nothing
            ' raise an exception.
            sSQL = dbHelper.GetSelectQuery(TableName) & " WHERE " & _
                   "UPPER(MacAddress)=" & "'" & MacAdd.Trim.ToUpper.Replace("'", "''") & "' AND " & _
                   "ClientIP=" & "'" & ClientIP.Trim.Replace("'", "''") & "'"
            ' A blank computer name drops that condition, so any name matches.
            If CompName.ToString.Trim <> "" Then sSQL = sSQL & " AND " & "UPPER(ComputerName)=" & "'" & CompName.Trim.ToUpper.Replace("'", "''") & "'"
            GetRecord = OpenDataTable(sSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

    '------------------------------------------------------------------------------------------------
    'Procedure InsertUpdateRecord ()
    'Description : assigns auto numbers to new rows on Oracle and saves the records
    'Parameters  : datatable                        : datatable variable
    'Returns     : Boolean                          : True .
    '------------------------------------------------------------------------------------------------
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim Dr As DataRow
            For Each Dr In dt.Rows
                If Dr.RowState = DataRowState.Added Then
                    ' Only Oracle takes Auto from SEQ_MACADDRESS here; for other database types
                    ' Auto is not set here.
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then Dr("Auto") = GetNextSequenceValue("SEQ_MACADDRESS")
                End If
            Next
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
