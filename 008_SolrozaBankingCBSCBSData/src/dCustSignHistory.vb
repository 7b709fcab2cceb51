' Reads and saves CustSignHistory rows, and each method raises the instance flag blnUseSignServer
' for its own database work. The flag is exposed through the overridden UseSignServer property and
' reset to False in every Finally. Because that flag is shared object state, a helper's Finally
' clears it. This is why InsertUpdateRecord sets it again after GetNextSignAuto returns. New rows
' are numbered per branch from max(Auto)+1. The unauthorised list can be limited to the department
' of a given user when the branch has UserDeptWiseAutho set to 1.
Imports Solroza.Banking.CBS.Enums

Public Class dCustSignHistory : Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustSignHistory"
    Protected Const TableName As String = "CustSignHistory"

    Private blnUseSignServer As Boolean
    ''' <summary>
    ''' Returns the flag each method sets before its database work and clears in Finally. Between
    ''' calls it reads False.
    ''' </summary>
    Protected Overrides ReadOnly Property UseSignServer() As Boolean
        Get
            Return blnUseSignServer
        End Get
    End Property
    ''' <summary>
    ''' A blank or whitespace-only sQuery builds a lookup by BranchCode and Auto. Any other text is
    ''' run exactly as given. The dt argument is handed to the OpenDataTable overload along with the
    ''' query.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim rs As DataTable

        Try
            Dim strSQL As String
            blnUseSignServer = True
            If sQuery.Trim = "" Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where BranchCode=" & pBranchCode & " And Auto = " & pAuto
            Else
                strSQL = sQuery
            End If
            rs = OpenDataTable(strSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try
        Return rs
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim blnSuccess As Boolean
        Dim AutoNo As Integer

        Try
            blnUseSignServer = True
            ' All added rows are numbered from the BranchCode of the first row in the table,
            ' whatever their own branch. For example, a branch maximum of 7 gives new rows 8 and
            ' 9. A table with no rows fails here, and the error is rethrown through LANVOVEXError.
            AutoNo = GetNextSignAuto(dt.Rows(0).Item("BranchCode"))
            For Each r As DataRow In dt.Rows
                If r.RowState = DataRowState.Added Then
                    r("auto") = AutoNo
                    AutoNo += 1
                End If
            Next
            ' This must be set again, because GetNextSignAuto's Finally has just set the flag back
            ' to False.
            blnUseSignServer = True
            If UpdateDataTable(dt, True) Then
                blnSuccess = True
            End If
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try
        Return blnSuccess
    End Function

    Public Function CheckUnAuthoEntryExists(ByVal pCustNo As Integer) As Boolean
        Dim sSQL As String
        Dim _rs As DataTable
        Dim BlnChk As Boolean

        _rs = New DataTable
        Try

            blnUseSignServer = True
            ' Counts history rows for the customer where Authorised is 0 or null. The method
            ' returns True only when that count is above 0.
            sSQL = "select count(*) from custsignhistory where custno=" & pCustNo & " and (authorised=0 or authorised is null) "

            _rs = OpenDataTable(sSQL, _rs, TableName, True)

            If _rs.Rows.Count > 0 AndAlso Not IsDBNull(_rs.Rows(0).Item(0)) AndAlso Val(_rs.Rows(0).Item(0)) > 0 Then
                BlnChk = True
            Else
                _rs = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckUnAuthoEntryExists", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try
        CheckUnAuthoEntryExists = BlnChk
    End Function

    Public Function GetRecordUnAuthorised(ByVal pCustNo As Integer) As DataTable
        Dim rs As DataTable

        Try
            Dim strSQL As String
            blnUseSignServer = True
            strSQL = dbHelper.GetSelectQuery(TableName) & " where custno=" & pCustNo & " and (authorised=0 or authorised is null) "
            rs = OpenDataTable(strSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordUnAuthorised", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' The branch setting and the user's department are read before the flag is raised, so those
    ''' two queries run with UseSignServer False.
    ''' </summary>
    Public Function GetUnAuthoList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsTemp As DataTable = New DataTable
        Dim rs As DataTable
        Dim ModifyID As Integer
        Dim objBranch As New dBranchMaster
        Dim sSQL As String
        Dim sQRY As String = ""

        Try
            rsTemp = objBranch.GetRecord(pBranchCode, Nothing)
            If Not IsDBNull(rsTemp.Rows(0).Item("UserDeptWiseAutho")) Then
                ' When department-wise authorisation is on, the list is limited to entries whose
                ' operator shares pSpr's department. If that department is 0 or null, an empty
                ' DataTable with no columns is returned and no list query runs.
                If rsTemp.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    ModifyID = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If ModifyID > 0 Then
                        sQRY = " and u.userdeptcode=" & ModifyID & " "
                    Else
                        rs = New DataTable
                        Exit Try
                    End If
                End If
            End If

            blnUseSignServer = True
            ' The acno and name columns are constants (0 and an empty string), so every row
            ' returned has the same column set.
            sSQL = "select ch.custno,0 as acno,'' as name,ch.operator as opr,ch.entrynode,ch.auto from custsignhistory ch left join users u on ch.operator=u.code where " & _
                   " ch.branchcode=" & pBranchCode & " and " & _
                   " (ch.authorised=0 or ch.authorised is null)" & sQRY

            rs = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoList", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try
        Return rs
    End Function

    Private Function GetNextSignAuto(ByVal BranchID As Integer) As Integer
        Dim _rs As DataTable = New DataTable
        Dim sSQL As String

        Try
            blnUseSignServer = True
            ' Returns 1 for a branch with no rows, since MAX over no rows is NULL. If the result
            ' table has no rows at all, the function returns its default of 0.
            sSQL = "select max(AUTO)+ 1 as NewValue from CustSignHistory where BranchCode = " & BranchID
            _rs = OpenDataTable(sSQL, _rs, TableName, True)
            If _rs.Rows.Count <> 0 Then
                GetNextSignAuto = IIf(IsDBNull(_rs.Rows(0).Item(0)), 1, _rs.Rows(0).Item(0))
            End If
            _rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSignAuto", gModuleName, True)
        Finally
            blnUseSignServer = False
        End Try
    End Function

End Class
