''' <summary>
''' Maintains the IMFCodeMaster table of codes and links accounts to those codes through the IMFCode
''' column of Accounts. New master rows get IDs one above the current maximum: InsertUpdateRecord
''' calls GetAutoNo once and numbers each added row from that value. Read methods return every code,
''' or only the codes whose brlf is 'L' (optionally a single Id). Another read method returns the
''' open accounts tied to a code, with separate SQL for Oracle and for other databases. DeleteRecord
''' and UpdateIMFCode only write the IMFCode column of one account.
''' </summary>
Public Class dIMFCode : Inherits DataCommon
#Region "Declarations"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dIMFCode"
    Protected Const TableName As String = "IMFCodeMaster"
#End Region
#Region "IMF Code"
    ''' <summary>
    ''' A supplied sQuery replaces the whole query, so the ID argument is then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal ID As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            If IsNothing(sQuery) Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where ID = " & ID
            Else
                sSQL = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' The base number is read once for the whole table. Each added row takes the next
            ' value in turn: with a current maximum ID of 7, two added rows get 8 and 9. Rows that
            ' are not new keep their ID.
            Dim lgAuto As Double = GetAutoNo()
            For Each CurrentRow As DataRow In rs.Rows
                If CurrentRow.RowState = DataRowState.Added Then
                    CurrentRow.Item("ID") = lgAuto : lgAuto = lgAuto + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Try
            Dim sSQL As String = ""
            Dim rs As New DataTable
            Dim myCultureInfo As System.Globalization.CultureInfo
            Dim ThisCultureSet As String = ""
            Dim pCultureInfo As String = String.Empty
            myCultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ThisCultureSet = myCultureInfo.TextInfo.CultureName
            ' The maximum covers the whole table, whatever the branch or code.
            sSQL = " select max(ID) as ID from IMFCodeMaster "
            rs = OpenDataTable(sSQL, TableName)
            ' An empty table makes max(ID) DBNull, which is treated as 0, so the first ID issued
            ' is 1.
            GetAutoNo = IIf(IsDBNull(rs.Rows(0).Item("ID")), 0, rs.Rows(0).Item("ID")) + 1


        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        End Try
    End Function
    Public Function GetList() As DataTable
        Try
            Dim sSQL As String = ""
            Dim rs As New DataTable
            Dim sFinalSQL As String = ""
            Dim pCultureInfo As String = ""
            sSQL = "select Id,code,Descr,brlf from IMFCodeMaster "
            ' Returns the four columns for every row with no filter, and passes no table name to
            ' OpenDataTable.
            GetList = OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetIMFCodeLeave() As DataTable
        Try
            ' brlf is compared in upper case, so both 'l' and 'L' rows are returned.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where UPPER(brlf) = 'L' "
            GetIMFCodeLeave = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFCodeleft", gModuleName)
        End Try
    End Function
    Public Function GetIMFAcWise(ByVal pIMFCode As String) As DataTable
        Try
            Dim sSQL As String
            ' The Oracle query uses nvl and compares the code in upper case on both sides. The
            ' other query uses IsNull and compares the code exactly as passed. In both, single
            ' quotes in pIMFCode are doubled so the value stays inside the string literal.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Accounts with a null status count as status 0 and are kept unless closed;
                ' accounts with a null or 0 imfcode are left out.
                sSQL = " select a.imfcode,i.Code, a.Acno,a.name from Accounts a ,IMFCodeMaster i  where nvl(a.Status,0) <> " & Enums.EnumClass.AccountStatusEnum.AccountClosed & " and nvl(a.imfcode,0) <> 0 and UPPER(i.code)  = '" & Replace(pIMFCode.ToUpper, "'", "''") & "' and a.imfcode  = i.Id "
            Else
                sSQL = " select a.imfcode,i.Code, a.Acno,a.name from Accounts a ,IMFCodeMaster i  where IsNull(a.Status,0) <> " & Enums.EnumClass.AccountStatusEnum.AccountClosed & " and isnull(a.imfcode,0) <> 0 and i.code  = '" & Replace(pIMFCode, "'", "''") & "' and a.imfcode  = i.Id "
            End If
            GetIMFAcWise = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFAcWise", gModuleName)
        End Try
    End Function

    Function DeleteRecord(ByVal pAcno As Double) As Boolean
        Try
            Dim pQuery As String
            ' Despite the method name, no row is removed. The account's IMFCode is set to Null,
            ' and the method returns True whenever ExecuteQuery does not throw.
            pQuery = " update  Accounts  set IMFCode = Null where acno =  " & pAcno & ""
            ExecuteQuery(pQuery, , 180)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function UpdateIMFCode(ByVal pAcno As Double, ByVal pImfcode As Integer) As Boolean
        Try
            Dim pQuery As String
            ' Returns True whenever ExecuteQuery does not throw, whether or not an account with
            ' that number exists.
            pQuery = " update  Accounts  set IMFCode = " & pImfcode & " where acno =  " & pAcno & ""
            ExecuteQuery(pQuery, , 180)
            UpdateIMFCode = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

    Public Function GetIMFIDLeave(ByVal pId As Int32) As DataTable
        Try
            ' Returns an empty table when the Id exists but its brlf is not 'L'.
            Dim sSQL As String = dbHelper.GetSelectQuery(TableName) & " where UPPER(brlf) = 'L' and Id = " & pId & " "
            GetIMFIDLeave = OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFIDLeave", gModuleName)
        End Try
    End Function
#End Region

End Class
