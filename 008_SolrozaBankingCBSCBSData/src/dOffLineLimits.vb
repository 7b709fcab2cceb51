#Region "Imports"
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

'Purpose            : Class which interacts with the Database for Offline Limits
'Added on           : Aug 05 2003
Public Class dOffLineLimits
    Inherits DataCommon
#Region "SecModules"
    'Contains named constants for the functionality to which rights are checked in this class
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOffLineLimits"
    ''' <summary>
    ''' Serves both as the source for GetFieldNames and as the name given to the returned
    ''' DataTable.
    ''' </summary>
    Protected Const TableName As String = "OffLineLimits"
#End Region

#Region "DB Functions"
#Region "Queries Searches & Read"
    '***********************************************************************************************
    'Procedure Name    : GetRecord
    'Purpose           : Would return the Offline Limits record of the given Acno.
    'Inputs            : Acno, sQuery
    'Outputs           : DataTable
    '***********************************************************************************************
    Public Function GetRecord(ByRef iAcno As Double, _
                              Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim rs As DataTable
            Dim SqlStr As String
            ' A caller's sQuery replaces the whole query, and iAcno is then not applied.
            If IsNothing(sQuery) = True Then
                SqlStr = "Select " & GetFieldNames(TableName) & " from OffLineLimits where acno = " & iAcno
            Else
                SqlStr = sQuery
            End If
            rs = OpenDataTable(SqlStr, TableName, True)
            Return rs

        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName, True)
        End Try
    End Function

#End Region

#Region "DB Set"
    '***********************************************************************************************
    'Procedure Name    : InsertUpdateRecord
    'Purpose           : Common Function to Save both new Data and update a modified Data,
    '                  : Acno is a Unique No, hence can be used to check for existing Data.
    '                  : All fields are passed in the Rsultset provided,the values are transacted 
    'Inputs            : Record Set
    'Outputs           : If committed returns True
    '***********************************************************************************************
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try
            ' Added and modified rows are both saved by this one call. No key is assigned
            ' here, so added rows carry their own acno.
            Return UpdateDataTable(rs, True)

        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

#End Region

#End Region
End Class
