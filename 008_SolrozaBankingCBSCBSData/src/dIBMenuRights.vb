' Reads and saves IBMenuRights rows for one user and account, and merges a user's access-rights
' strings into one. GetRecord builds a filtered select from dbHelper's base query for the table,
' or runs caller-supplied SQL instead. InsertUpdateRecord writes back the DataTable the caller
' edited, so the usual path is read, change rows, then save. GetMenuAccessRigths runs an aggregate
' query on the same table and returns a single string. Each query's SQL text follows the dialect
' chosen by DBType, and every method routes exceptions through LANVOVEXError with gModuleName.
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Text
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dIBMenuRights
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError by every method, so rethrown errors carry this class's full name.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIBMenuRights"
    ''' <summary>
    ''' Serves as the key for dbHelper.GetSelectQuery and as the table name passed to OpenDataTable
    ''' and UpdateDataTable callers' tables in GetRecord.
    ''' </summary>
    Protected Const TableName As String = "IBMenuRights"

    ''' <summary>
    ''' Returns the rows for one user and account. When sQuery is given, it is cast to a String and
    ''' run as is, so pUserId and pAcno are ignored. A value that cannot be cast makes CType throw,
    ''' and the error is rethrown below.
    ''' </summary>
    Public Function GetRecord(ByVal pUserId As String, ByVal pAcno As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim str As String
            If IsNothing(sQuery) Then
                ' On Oracle both the column and the argument are upper-cased, so abc matches ABC.
                ' The other branch compares the values as passed and leaves case handling to the
                ' database's own comparison rules. In both branches each single quote is doubled,
                ' turning a'b into a''b, so the value stays inside its string literal.
                If DBType = DataBaseTypeEnum.Oracle Then
                    str = dbHelper.GetSelectQuery(TableName) & " where UPPER(UserId)='" & Replace(pUserId.ToUpper, "'", "''") & "' And UPPER(Acno)='" & Replace(pAcno.ToUpper, "'", "''") & "'"
                Else
                    str = dbHelper.GetSelectQuery(TableName) & " where UserId='" & Replace(pUserId, "'", "''") & "' And Acno='" & Replace(pAcno, "'", "''") & "'"
                End If
            Else
                str = CType(sQuery, String)
            End If

            Return OpenDataTable(str, TableName, True)

        Catch expErr As Exception
            ' Every failure is rethrown through LANVOVEXError, tagged with the method and module
            ' name.
            Throw LANVOVEXError(expErr, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Pass back the table returned by GetRecord after editing its rows; the Boolean result is
    ''' whatever UpdateDataTable reports.
    ''' </summary>
    Public Function InsertUpdateRecord( _
        ByRef rs As DataTable) As Boolean
        Try
            ' Saves whatever the caller has changed in rs; failures go through LANVOVEXError like
            ' the reads.
            Return UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Combines all of a user's access-rights strings into one. For each of the 37 character
    ''' positions it takes the highest digit found at that position in any of the user's rows. Only
    ''' rows whose AccessRights is exactly 37 characters long take part, and the user id is trimmed
    ''' and matched without regard to case. Example: rows starting 1000 and 0120 give 1120 for those
    ''' first four places.
    ''' </summary>
    Public Function GetMenuAccessRigths(ByVal strUserId As String) As String
        Dim tQuery As New System.Text.StringBuilder
        Dim obj As Object
        Try
            ' Each appended piece handles one position. substr or substring takes the single
            ' character, the cast turns it into a number so MAX compares digits numerically, and
            ' the result is converted back to text. The pieces are joined with || on Oracle and +
            ' elsewhere. A position holding a non-digit character makes the cast fail, and the
            ' error is rethrown.
            If DBType = DataBaseTypeEnum.Oracle Then
                tQuery.Append(" Select ltrim(to_char(Max(cast(substr(AccessRights,1,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,2,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,3,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,4,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,5,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,6,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,7,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,8,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,9,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,10,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,11,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,12,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,13,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,14,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,15,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,16,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,17,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,18,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,19,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,20,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,21,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,22,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,23,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,24,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,25,1) as Numeric(18,4))))) || ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,26,1 ) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,27,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,28,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,29,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,30,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,31,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,32,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,33,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,34,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,35,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,36,1) as Numeric(18,4))))) ||  ")
                tQuery.Append(" ltrim(to_char(Max(cast(substr(AccessRights,37,1) as Numeric(18,4)))))   ")
                ' The length filter matches the 37 pieces above, so positions stay aligned.
                ' Changing the width of the rights string means changing the number of pieces,
                ' this filter, the matching filter in the other branch and the fallback string
                ' together.
                tQuery.Append(" as AccessRights From IbMenuRights where upper(userid)='" + strUserId.Trim().ToUpper().Replace("'", "''") + "' and LENGTH(accessrights) = 37")
            Else
                ' STR right-justifies a number in a ten-character field by default, so ltrim
                ' strips the leading spaces and each piece adds one digit. convert to Numeric uses
                ' scale 0, so the digits come back without decimals.
                tQuery.Append("Select ltrim(str(Max(convert(Numeric,substring(AccessRights,1,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,2,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,3,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,4,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,5,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,6,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,7,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,8,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,9,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,10,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,11,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,12,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,13,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,14,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,15,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,16,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,17,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,18,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,19,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,20,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,21,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,22,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,23,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,24,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,25,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,26,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,27,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,28,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,29,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,30,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,31,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,32,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,33,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,34,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,35,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,36,1))))) + ")
                tQuery.Append(" ltrim(str(Max(convert(Numeric,substring(AccessRights,37,1)))))   ")
                tQuery.Append(" as AccessRights From IbMenuRights where upper(userid)='" + strUserId.Trim().ToUpper().Replace("'", "''") + "' and len(accessrights) = 37")
            End If

            ' When no row qualifies, every MAX is NULL. The joined result is then NULL, on Oracle
            ' and under SQL Server's default null-concatenation behaviour, so the scalar comes
            ' back as DBNull or Nothing, which the next check handles.
            obj = ExecuteScalar(tQuery.ToString, True)
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                ' Falls back to a string of zeros, one per position, so callers get a rights
                ' string with nothing granted instead of a null.
                obj = "0000000000000000000000000000000000000"
            End If

            Return CType(obj, String)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, "GetMenuAccessRigths", gModuleName, True)
        Finally
            ' Clearing the locals here does not affect the value already returned from obj.
            tQuery = Nothing
            obj = Nothing
        End Try
    End Function

End Class
