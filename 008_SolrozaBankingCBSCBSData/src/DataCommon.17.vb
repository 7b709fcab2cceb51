' Prepares the database objects behind the payment and receipt scroll reports, and checks whether
' a separate reporting server can be reached. Both public setup methods first read systemlock from
' bankparameters and refuse to continue unless it is nonzero. CreateTransactionScrollStoredProcs
' then runs five stored-procedure creators in a fixed order and stops at the first one that fails.
' CreateFunctionCheckTableExist can first call IsReportingServerLive, which points the shared Conn
' at the connection string decrypted from cbsdbconnreport.txt and tries to open it. It then
' recreates the CheckTableExists SQL function.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports Solroza.General
Imports System.IO
Imports System.Configuration
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.Common
Partial Public Class DataCommon
#Region "Payment and Receipt Scroll Reports"
    ''' <summary>
    ''' Returns False with poutErrMsg set when the bank is not locked or a creator fails, and True
    ''' only after all five creators succeed.
    ''' </summary>
    Public Function CreateTransactionScrollStoredProcs(ByRef poutErrMsg As String) As Boolean
        Try
            Dim SystemLockValue As Integer
            ' isnull turns a null lock into 0, and an empty table leaves SystemLockValue at its
            ' default of 0, so both cases are rejected as not in day-end mode.
            Dim strSql As String = "select isnull(systemlock,0) from bankparameters"
            Dim dtTable As DataTable = OpenDataTable(strSql, "bankparameters", True)
            If dtTable.Rows.Count > 0 Then
                SystemLockValue = dtTable.Rows(0).Item(0)
            End If
            dtTable = Nothing
            If SystemLockValue = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                CreateTransactionScrollStoredProcs = False
                Exit Function
            End If
            ' poutErrMsg is passed ByRef so a failing creator can supply the message, and the
            ' first False skips every later creator.
            If CreateClgSlipWiseStoredProc(poutErrMsg) = False Then
                CreateTransactionScrollStoredProcs = False
                Exit Function
            End If
            If CreateClgScrollStoredProc(poutErrMsg) = False Then
                CreateTransactionScrollStoredProcs = False
                Exit Function
            End If

            If CreateClgScrollBrStoredProc(poutErrMsg) = False Then
                CreateTransactionScrollStoredProcs = False
                Exit Function
            End If

            If CreateClgCreditScrollStoredProc(poutErrMsg) = False Then
                CreateTransactionScrollStoredProcs = False
                Exit Function
            End If

            If CreateBankWiseClgScrollStoredProc(poutErrMsg) = False Then
                CreateTransactionScrollStoredProcs = False
                Exit Function
            End If
            CreateTransactionScrollStoredProcs = True
        Catch ex As Exception
            ' Exceptions are wrapped and rethrown rather than turned into a False result.
            Throw LANVOVEXError(ex, "CreateTransactionScrollStoredProcs", "DataCommon", True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only if Conn.Open succeeds with the report connection string; every other path
    ''' returns False.
    ''' </summary>
    Public Function IsReportingServerLive() As Boolean
        IsReportingServerLive = False
        Dim clsFunctions As clsFunctions
        Dim connstring As String = ""
        Dim connfilePath = ""
        Dim foldervalue = ""
        Try

            ' Uses the DBCONNFILEPATH setting when it is present and falls back to the application
            ' base directory otherwise.
            If IsNothing(ConfigurationManager.AppSettings("DBCONNFILEPATH")) = True Then
                foldervalue = AppDomain.CurrentDomain.BaseDirectory
            Else
                foldervalue = ConfigurationManager.AppSettings("DBCONNFILEPATH") & ""
            End If
            If String.IsNullOrEmpty(foldervalue) = True OrElse foldervalue.Trim() = "" Then
                Return IsReportingServerLive
            End If
            If File.Exists(foldervalue & "\cbsdbconnreport.txt") = False Then
                Exit Function
            End If
            connfilePath = foldervalue & "\cbsdbconnreport.txt"
            clsFunctions = New clsFunctions()
            connstring = clsFunctions.GetStringFromEncryptedFile(connfilePath)
            clsFunctions = Nothing
            ' Closes the shared Conn before its connection string is replaced; after this method
            ' Conn still holds the report string and is closed by the Finally block.
            cnClose()
            ' A new connection object is created only when Conn is Nothing, so an existing object
            ' is reused whatever its provider type.
            Select Case DBType
                Case DataBaseTypeEnum.SQLSERVER
                    If Conn Is Nothing Then Conn = New SqlConnection
                Case DataBaseTypeEnum.MSACCESS
                    If Conn Is Nothing Then Conn = New OleDbConnection
                Case DataBaseTypeEnum.ORACLE
                    If Conn Is Nothing Then Conn = New OracleConnection
                Case DataBaseTypeEnum.MYSQL
                    If Conn Is Nothing Then Conn = New Odbc.OdbcConnection
            End Select
            Conn.ConnectionString = connstring
            Conn.Open()
            Return True
        Catch ex As Exception
            Return False
        Finally
            cnClose()
        End Try
    End Function
    Public Function CreateFunctionCheckTableExist(ByRef poutErrMsg As String, ByVal blnReportServer As Boolean) As Boolean
        Try
            Dim SystemLockValue As Integer
            Dim strSql As String = "select isnull(systemlock,0) from bankparameters"
            Dim dtTable As DataTable = OpenDataTable(strSql, "", True)
            If dtTable.Rows.Count > 0 Then
                SystemLockValue = dtTable.Rows(0).Item(0)
            End If
            dtTable = Nothing
            If SystemLockValue = 0 Then
                poutErrMsg = "Bank Has To Be In Day-End Mode,To Run This Program."
                CreateFunctionCheckTableExist = False
                Exit Function
            End If
            ' The reporting server is probed only when requested, and before blnUseReportingServer
            ' is changed.
            If blnReportServer = True Then
                If IsReportingServerLive() = False Then
                    poutErrMsg = "Reporting Server Not Found, Please check Report Connection"
                    CreateFunctionCheckTableExist = False
                    Exit Function
                End If
            End If
            ' Stores the choice in the shared blnUseReportingServer field before the drop and
            ' create statements run.
            blnUseReportingServer = blnReportServer
            ' XType FN matches scalar functions, and the existing one is dropped first because
            ' CREATE fails on a name already in use.
            strSql = "select count(*) from sysobjects where name = 'CheckTableExists' And XType='FN'"
            dtTable = OpenDataTable(strSql, "", True)
            If dtTable.Rows(0).Item(0) > 0 Then
                ExecuteQuery("drop Function CheckTableExists", True, 180)
            End If
            Dim strQuery As New StringBuilder
            strQuery.AppendLine("CREATE Function CheckTableExists (@TblName varchar(50)) ")
            strQuery.AppendLine("Returns bit With ENCRYPTION as ")
            strQuery.AppendLine("Begin ")
            strQuery.AppendLine("   Declare @A int ")
            strQuery.AppendLine("   Declare @b int ")
            ' XType U counts only user tables, so the function returns 1 for any count above zero
            ' (a count of 2 also gives 1) and 0 otherwise.
            strQuery.AppendLine("   select @A = count(*) from sysobjects where name = @TblName And XType='U'     ")
            strQuery.AppendLine("    IF @A > 0 ")
            strQuery.AppendLine("      BEGIN ")
            strQuery.AppendLine("        set @b = 1 ")
            strQuery.AppendLine("      END ")
            strQuery.AppendLine("    ElsE ")
            strQuery.AppendLine("      BEGIN ")
            strQuery.AppendLine("        set @b = 0 ")
            strQuery.AppendLine("      END ")
            strQuery.AppendLine("    Return @b ")
            strQuery.AppendLine("end ")
            ' Runs the CREATE with a 180 value for the third argument, the same one the drop
            ' statement uses.
            Call ExecuteQuery(strQuery.ToString, True, 180)
            strQuery = Nothing
            CreateFunctionCheckTableExist = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateFunctionCheckTableExist", "DataCommon", True)
        End Try
    End Function
#End Region
End Class
