#Region "Manager Information"
'****************************************************************************
'Class Name		        :	dDailyAsciiImpLog 
'Class Description		:	DailyAscii Import Log  class
'Created Date           :   04/06/2003
'****************************************************************************
#End Region
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Reads and saves rows of the DailyAsciiImpLog table through the inherited DataCommon helpers,
''' finding a log row by branch and file name.
''' </summary>
Public Class dDailyAsciiImpLog
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dDailyAsciiImpLog"

    Protected Const TableName As String = "DailyAsciiImpLog"

    Public Function GetRecord( _
    ByVal pBranchCode As Integer, _
     ByVal pFileName As String, _
    Optional ByRef sQuery As String = "", _
    Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim mOpenQuery As String

        Try

            ' A non-blank sQuery replaces the built query entirely, so pBranchCode and pFileName
            ' are then ignored.
            If sQuery.Trim = "" Then

                ' Both sides are upper-cased so the file name match ignores case, and each
                ' apostrophe is doubled to keep the name one SQL literal: day's.txt becomes
                ' 'DAY''S.TXT'.
                mOpenQuery = dbHelper.GetSelectQuery(TableName) & " where BranchCode = " & pBranchCode & " and UPPER(FileName) = '" & pFileName.ToUpper.Replace("'", "''") & "' "

            Else

                mOpenQuery = sQuery

            End If
            Return OpenDataTable(mOpenQuery, dt, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            Return UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

    End Function

End Class
