' Checks whether a given account number appears in the "acno" column of a record set.
Imports System.Data.OracleClient
Imports iCBSEnums.Schemes
Imports Solroza.Banking.CBS.CBSData.mdlGeneral
Imports Solroza.Banking.CBS.Functions.basRecordSet
Imports Solroza.Banking.CBS.Functions.FunctionsCommon
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class dTrialBalance
    Inherits DataCommon
#Region "Functions"

#Region "GLTrial"

    ''' <summary>
    ''' Scans rows in order and stops at the first match, so duplicates change nothing; an empty
    ''' table returns False.
    ''' </summary>
    Private Function GroupIsSubGroup(ByVal myRecSet As DataTable, ByRef lngAcNo As Integer) As Boolean
        Try
            Dim oRow As DataRow
            For Each oRow In myRecSet.Rows

                If oRow("acno") = lngAcNo Then
                    GroupIsSubGroup = True
                    Exit Function
                End If
            Next
            Return False
        Catch ex As Exception
            ' Any failure, such as a missing "acno" column, is passed to LANVOVEXError and
            ' rethrown.
            Throw LANVOVEXError(ex, "GroupIsSubGroup", gModuleName, True)
        End Try
    End Function

#End Region
#End Region

End Class
