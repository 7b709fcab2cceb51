' Reads and saves SecurityCaption rows, which hold each field's number, variable name, caption,
' input type and tab order per security base code, and lists the base codes from SecurityBaseType.
' GetHTMLTagList and GetRecord take an optional full SQL string that replaces the query they would
' build. GetSpecificFieldNumber maps a variable name to its field number.
#Region " Imports Directives"
Imports System.Data

#End Region

Public Class dSecurityCaption
    Inherits Solroza.Banking.CBS.CBSData.DataCommon


#Region " Class Level Variables"
    'The Name of the Module..
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityCaption"
    Protected Const TableName As String = "SecurityCaption"
#End Region

#Region " Get Record "

    ''' <summary>
    ''' Returns every SecurityCaption column for a base code, ordered by TabIndex and then
    ''' FieldNumber. When sQuery is given it is run instead, and pSecurityBaseCode is ignored.
    ''' </summary>
    Public Function GetHTMLTagList(ByVal pSecurityBaseCode As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            'Check If Query Is Nothing
            If IsNothing(sQuery) Then
                strSQL = "Select " & _
                        dbHelper.GetFieldNames(TableName) & _
                        " From SecurityCaption where SecurityBaseCode = " & pSecurityBaseCode & " Order By TabIndex,FieldNumber"
            Else
                strSQL = CStr(sQuery)
            End If
            Return (OpenDataTable(strSQL, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Insert Update Record "

    ''' <summary>
    ''' Passes the table straight to UpdateDataTable; unlike dSecurityChgRegHistory, it assigns no
    ''' keys to added rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return (UpdateDataTable(rs))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


#End Region

#Region " BASIC SECURITY Functions "

    ''' <summary>
    ''' Returns variable names with their field numbers for a base code, in no set order.
    ''' </summary>
    Public Function GetVariableList(ByVal pSecurityBaseCode As Short) As System.Data.DataTable
        Try
            Dim SQLstr As String
            SQLstr = "Select VariableName,FieldNumber From SecurityCaption Where SecurityBaseCode=" & pSecurityBaseCode
            'Open DataTable And Return
            Return (OpenDataTable(SQLstr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetVariableList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns caption, field number and input type for a base code, in no set order.
    ''' </summary>
    Public Function GetCaptionList(ByVal pSecurityBaseCode As Short) As System.Data.DataTable
        Try
            Dim SQLstr As String
            SQLstr = "Select Caption,FieldNumber,InputType From SecurityCaption Where SecurityBaseCode=" & pSecurityBaseCode
            'Open DataTable And Return
            Return (OpenDataTable(SQLstr, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetCaptionList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the field number of one variable name within a base code, doubling single quotes so
    ''' a'b becomes 'a''b' in the SQL. The first row wins if several match. Both a missing row and a
    ''' null FieldNumber give 0, so callers cannot tell either case from a real field number 0.
    ''' </summary>
    Public Function GetSpecificFieldNumber(ByVal pSecurityBaseCode As Short, ByVal pVariableName As String) As Short
        Try
            Dim dtCaption As DataTable
            Dim strQuery As String
            strQuery = "Select FieldNumber From SecurityCaption Where SecurityBaseCode=" & pSecurityBaseCode & " And VariableName='" & Replace(pVariableName, "'", "''") & "'"
            dtCaption = OpenDataTable(strQuery, TableName)

            If dtCaption.Rows.Count > 0 Then
                ' CShort throws on a value outside the Short range, and that error is rethrown
                ' through LANVOVEXError.
                Return CShort(IIf(IsDBNull(dtCaption.Rows(0).Item(0)), 0, dtCaption.Rows(0).Item(0)))
            Else
                Return 0
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetSpecificFieldNumber", gModuleName, True)
        End Try
    End Function

#End Region

#Region " BS Security Parameter Master "

    ''' <summary>
    ''' Returns every security base type as Code and Descr, ordered by Code.
    ''' </summary>
    Public Function GetSecurityBaseCode() As DataTable
        Dim dtbl As New DataTable
        Try
            Dim SQLstr As String
            SQLstr = "Select Code, Descr From SecurityBaseType order by code"
            dtbl = OpenDataTable(SQLstr, "")
            Return (dtbl)
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetSecurityBaseCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the SecurityCaption row for one base code and field number; a supplied sQuery
    ''' replaces this query, and both numeric arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal mSecurityBaseCode As Integer, ByVal mtxtFieldNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strSQL As String
            'Check If Query Is Nothing
            If IsNothing(sQuery) Then
                strSQL = "Select " & _
                        dbHelper.GetFieldNames(TableName) & _
                        " from SecurityCaption where SecurityBaseCode = " & mSecurityBaseCode & _
                        " and FieldNumber =" & mtxtFieldNo
            Else
                strSQL = CStr(sQuery)
            End If
            Return (OpenDataTable(strSQL, TableName))
        Catch excp As Exception
            'Error Handler
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

#End Region

End Class
