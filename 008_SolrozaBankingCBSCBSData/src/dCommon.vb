' Looks up rows in shared master tables: the offline permission of a function for a bank or branch
' host, the list of tables in tableandfieldnames, and report file names in reportfilemaster. Each
' method builds its SQL, runs it through OpenDataTable and reports failures through LANVOVEXError
' with its own name.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Functions.Solroza.Banking.CBS.Functions
Imports System.Data.OleDb

Public Class dCommon
    Inherits DataCommon

    Private Const TableName As String = "Common"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.d" & TableName

    Private Const CSTINITCATALOG As String = "Initial Catalog"
    Private Const CSTDBUSERID As String = "User Id"
    Private Const CSTDBPASSWD As String = "Password"

    ''' <summary>
    ''' Chooses which offline-permission column IsFunctionValidForOffLine reads.
    ''' </summary>
    Enum HostEnum
        eHostBank = 1
        eHostBranch = 2
    End Enum

    ''' <summary>
    ''' Returns True only when the PasswordReqMaster row for SubCode pOption holds 1 in the column
    ''' for pHost. A host outside the enum gives False. When no row is found the function ends
    ''' without a Return, which yields the Boolean default of False.
    ''' </summary>
    Public Function IsFunctionValidForOffLine(ByVal pOption As Object, ByRef pHost As HostEnum) As Boolean
        Dim dt As New DataTable
        Dim sSql As String

        ' CDec with the invariant culture writes the number with a period whatever the locale. A
        ' pOption that cannot convert throws here, before the Try, so it is not passed through
        ' LANVOVEXError.
        sSql = dbHelper.GetSelectQuery("PasswordReqMaster") & " where SubCode = " & CDec(pOption).ToString(System.Globalization.CultureInfo.InvariantCulture)

        Try
            dt = OpenDataTable(sSql, TableName, True)
            If dt.Rows.Count Then
                If pHost = HostEnum.eHostBank Then
                    If dt.Rows(0)("AllowBankWhenOffline") = 1 Then
                        Return True
                    Else
                        Return False
                    End If

                ElseIf pHost = HostEnum.eHostBranch Then
                    If dt.Rows(0)("AllowBranchWhenOffline") = 1 Then
                        Return True
                    Else
                        Return False
                    End If

                Else
                    Return False
                End If

            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsFunctionValidForOffLine", gModuleName, True)
        Finally
            ' The table is cleared and disposed whether the lookup returned or threw.
            If Not dt Is Nothing Then
                dt.Clear()
                dt.Dispose()
                dt = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns distinct table numbers with upper-cased names. The All value skips the TableType
    ''' filter, so every table is listed.
    ''' </summary>
    Public Function GetTableList(ByVal TableType As EnumClass.TableTypeEnum) As DataTable
        Dim sQuery As String
        Try
            sQuery = "select distinct tablenumber, UPPER(tablename) tablename from tableandfieldnames"
            If TableType <> EnumClass.TableTypeEnum.All Then
                sQuery += " Where TableType = " & TableType
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetTableList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the Name stored for the given report code and report type, or an empty string when
    ''' no row matches.
    ''' </summary>
    Public Function GetReportFileName(ByVal pReportIndex As Short, ByVal pReportType As Short) As String
        Dim dt As New DataTable
        Dim sSql As String
        Try
            sSql = dbHelper.GetSelectQuery("reportfilemaster") & " where code=" & pReportIndex & " and reporttype=" & pReportType
            dt = OpenDataTable(sSql, TableName, True)
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0)("Name").ToString
            Else
                Return ""
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetReportFileName", gModuleName, True)
        End Try
    End Function


End Class
