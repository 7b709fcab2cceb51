' Reads and maintains ShareScriptMaster, which holds share scripts with their company name,
' exchange and last price. Single rows are fetched by auto or by script code, and short lists feed
' pickers and name or isimcode searches. Two authorisation lists join pending scripts to the users
' table; when the branch record asks for it, they are narrowed to the calling user's department.
' SetLastPriceFromAscii writes prices straight to the table by isimcode, while InsertUpdateRecord
' saves an edited DataTable after numbering its new rows. Option Strict is off here, so object
' values read from data rows are compared with late binding.
Option Explicit On

Public Class dShareScriptMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dShareScriptMaster"
    Protected Const TableName As String = "ShareScriptMaster"

    ''' <summary>
    ''' A non-Nothing sQuery replaces the built query entirely; otherwise all columns of the row
    ''' with that auto are read.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryToExecute As String

            If IsNothing(sQuery) = True Then
                sQueryToExecute = "Select " & dbHelper.GetFieldNames(TableName) & " from ShareScriptMaster where auto=" & lgAuto
            Else
                sQueryToExecute = CType(sQuery, String)
            End If
            GetRecord = OpenDataTable(sQueryToExecute, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByScriptCode(ByVal strShareScriptNo As String, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryToExecute As String

            If IsNothing(sQuery) = True Then
                ' The code is quoted with its single quotes doubled, so a code containing an
                ' apostrophe still forms one literal.
                sQueryToExecute = "Select " & dbHelper.GetFieldNames(TableName) & " from ShareScriptMaster where ScriptCode='" & Replace(strShareScriptNo, "'", "''") & "'"
            Else
                sQueryToExecute = CType(sQuery, String)
            End If
            GetRecordByScriptCode = OpenDataTable(sQueryToExecute, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScriptCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only Added rows are numbered, consecutively from GetNextAutoNo. Modified and deleted rows
    ''' reach UpdateDataTable with their auto unchanged.
    ''' </summary>
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try

            Dim lgAuto As Double
            lgAuto = GetNextAutoNo(TableName)
            For Each row As DataRow In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row.Item("auto") = lgAuto
                    lgAuto = lgAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns unauthorised scripts whose Status is not 9, each with the operator's alphacode and
    ''' code from users. The branch record for pBranchId decides whether the list is limited to the
    ''' department of user pSpr.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsBranch As New DataTable
        Dim lgCode As Integer
        Dim obj As New dBranchMaster
        Dim strQuery As String
        Dim strUserDeptWise As String = ""
        Try

            'Get the Department Wise ,
            rsBranch = obj.GetRecord(pBranchId)
            ' The branch record must exist. With no rows, Rows(0) throws and the error is rethrown
            ' through LANVOVEXError.
            If Not IsDBNull(rsBranch.Rows(0).Item("UserDeptWiseAutho")) Then
                ' With Option Strict off, the object field is compared to 1 at run time. Any other
                ' value, such as 0, skips the department filter and returns the full list.
                If rsBranch.Rows(0).Item("UserDeptWiseAutho") = 1 Then

                    'Get the department id wise trns gets authorised
                    lgCode = CType(ExecuteScalar("select   " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True), Integer)
                    ' A user with no department gets 0, because a null is replaced by 0. That user
                    ' receives an empty table rather than every pending script.
                    If lgCode > 0 Then
                        strUserDeptWise = " and u.userdeptcode=" & lgCode & " "
                    Else
                        Return New DataTable
                    End If

                End If
            End If

            strQuery = "select sm.auto,sm.scriptcode,sm.companyname,sm.lastprice,u.alphacode,u.code,sm.status from ShareScriptMaster sm,users u where u.code=sm.operator and sm.authorised=0 and  " & GetIsNullForSQL() & "(sm.status,0)<>9 " & strUserDeptWise & " order by sm.auto"
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        Finally
            ' Runs on every exit, including the early empty return and rethrown errors, and
            ' releases the branch table.
            If Not rsBranch Is Nothing Then
                rsBranch.Clear()
                rsBranch.Dispose()
                rsBranch = Nothing
            End If
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the same branch and department steps as GetListForAuthorisation, but narrows the
    ''' result to one script code. pScriptCode goes into the query as quoted text; for example, 1203
    ''' becomes sm.scriptcode = '1203'.
    ''' </summary>
    Public Function GetListForScriptAuthorisation(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0, Optional ByVal pScriptCode As Integer = 0) As DataTable
        Dim rsBranch As New DataTable
        Dim lgCode As Integer
        Dim obj As New dBranchMaster
        Dim strQuery As String
        Dim strUserDeptWise As String = ""
        Try

            'Get the Department Wise ,
            rsBranch = obj.GetRecord(pBranchId)
            If Not IsDBNull(rsBranch.Rows(0).Item("UserDeptWiseAutho")) Then
                If rsBranch.Rows(0).Item("UserDeptWiseAutho") = 1 Then

                    'Get the department id wise trns gets authorised
                    lgCode = CType(ExecuteScalar("select  " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True), Integer)
                    If lgCode > 0 Then
                        strUserDeptWise = " and u.userdeptcode=" & lgCode & " "
                    Else
                        Return New DataTable
                    End If

                End If
            End If

            strQuery = "select sm.auto,sm.scriptcode,sm.companyname,sm.lastprice,u.alphacode,u.code,sm.status from ShareScriptMaster sm,users u where u.code=sm.operator and sm.authorised=0 and  " & GetIsNullForSQL() & "(sm.status,0)<>9 and sm.scriptcode = '" & pScriptCode & "' " & strUserDeptWise & " order by sm.auto"
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForScriptAuthorisation", gModuleName, True)
        Finally
            If Not rsBranch Is Nothing Then
                rsBranch.Clear()
                rsBranch.Dispose()
                rsBranch = Nothing
            End If
            obj = Nothing
        End Try
    End Function

    Public Function GetScriptCodeList(Optional ByVal mExchange As Int16 = 0) As DataTable
        Dim strQuery As String
        Try
            ' Exchange 0 applies no filter, so every script is listed, ordered by ScriptCode.
            If mExchange = 0 Then
                strQuery = "Select ScriptCode,CompanyName From ShareScriptMaster Order By ScriptCode"
            Else
                strQuery = "Select ScriptCode,CompanyName From ShareScriptMaster where stockexchg = " & mExchange & " Order By ScriptCode"
            End If

            GetScriptCodeList = OpenDataTable((strQuery), TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetScriptCodeList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Updates LastPrice and lastpricedate on every row whose isimcode equals mISIMCode, then
    ''' passes back the value ExecuteQuery returns. If no row matches, nothing changes.
    ''' </summary>
    Public Function SetLastPriceFromAscii(ByVal mPrice As Decimal, ByVal mLastDate As Object, ByVal mISIMCode As String) As Integer
        Dim strQuery As String
        Try
            strQuery = "update sharescriptmaster set LastPrice = " & mPrice & ",lastpricedate ='" & GetDateStringForSQL(CDate(mLastDate), False) & "' where isimcode = '" & Replace(mISIMCode, "'", "''") & "'"
            Return ExecuteQuery(strQuery, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetLastPriceFromAscii", gModuleName, True)
        End Try
    End Function

    Public Function GetListOfscriptbyNameorISIN(ByVal strCompanyName As String, ByVal strISINNo As String, Optional ByVal NoofScript As Int16 = 100) As DataTable
        Dim strQuery As String, strWhereCond As String = ""
        Try

            ' Builds an OR of prefix matches. For example, name ABC and ISIN IN give companyname
            ' like 'ABC%' or isimcode like 'IN%'. A blank argument adds no term.
            If strCompanyName.Trim <> "" Then

                strWhereCond = "companyname like '" & Replace(strCompanyName, "'", "''") & "%'"

            End If

            If strISINNo.Trim <> "" Then

                If strWhereCond.Trim <> "" Then
                    strWhereCond = strWhereCond & " or  isimcode like '" & Replace(strISINNo, "'", "''") & "%'"
                Else
                    strWhereCond = " isimcode like '" & Replace(strISINNo, "'", "''") & "%'"
                End If

            End If

            ' Oracle applies rownum before ORDER BY within one select. The sorted rows are
            ' therefore wrapped in an outer select, which keeps the first NoofScript by company
            ' name. SQL Server uses TOP instead, and the default limit is 100.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strQuery = "select * From (select * From sharescriptmaster where (" & strWhereCond & ") order by CompanyName) where rownum <= " & NoofScript
            Else
                strQuery = "select top " & NoofScript & " * From sharescriptmaster where " & strWhereCond & " order by CompanyName "
            End If

            GetListOfscriptbyNameorISIN = OpenDataTable((strQuery), "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfscriptbyNameorISIN", gModuleName, True)
        End Try
    End Function
End Class
