' Reads and saves ECSRBIFileHDR rows through the inherited DataCommon helpers, wrapping any
' failure with LANVOVEXError before rethrowing it.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dECSRBIFileHDR : Inherits DataCommon
#Region "Class Data Members"
    Private Const TableName As String = "ECSRBIFileHDR"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dECSRBIFileHDR"
#End Region

#Region "Class Methods"
    ''' <summary>
    ''' When sQuery is blank, the generated select for the whole table is used. Because sQuery is
    ''' ByRef, that text is written back to the caller's variable.
    ''' </summary>
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName)
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of UpdateDataTable. Failures reach the caller as an exception, not as a
    ''' False result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim mflag As Boolean = False
        Try

            mflag = UpdateDataTable(dt)
        Catch Ex As Exception
            mflag = False
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try


        Return mflag
    End Function
#End Region

End Class
