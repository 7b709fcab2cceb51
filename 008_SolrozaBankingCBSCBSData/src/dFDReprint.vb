' Manages FD receipt reprint requests in the FDReprint table. Reads join the requests to Accounts,
' DepositMaster, AccountType or Users, depending on whether the caller is choosing requests to
' print, to authorise, or to check as pending. Writes save a whole DataTable through
' UpdateDataTable, and UpdateCashierAuto updates one column directly. Optional filters equal to 0
' are left out of the generated where clause.
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dFDReprint
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFDReprint"
    Protected Const TableName As String = "FDReprint"

    ''' <summary>
    ''' The receipt number is trimmed, upper-cased and has its quotes doubled before it is compared
    ''' with UPPER(NewReceiptNo). Case and surrounding spaces in the argument therefore do not
    ''' affect the match. A non-blank sQuery replaces the whole query.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pNewReceiptNo As String, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String
            If (sQuery.Trim = "") Then
                Sql = dbHelper.GetSelectQuery(TableName) & " where Acno = " & pAcno & " and UPPER(NewReceiptNo) = '" & pNewReceiptNo.Trim.ToUpper.Replace("'", "''") & "' "
            Else
                Sql = sQuery
            End If
            Return OpenDataTable(Sql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByAuto(ByVal pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim Sql As String
            If (sQuery.Trim = "") Then
                Sql = dbHelper.GetSelectQuery(TableName) & " where auto = " & pAuto
            Else
                Sql = sQuery
            End If
            Return OpenDataTable(Sql, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The deposit's reprint requests, the latest first.
    ''' </summary>
    Public Function GetRecordByDeposit(ByVal pAcno As Double, ByVal pDepositNo As Integer) As DataTable
        Try
            ' The account and deposit numbers reach OpenParamTable as @p0 and @p1 and are not
            ' joined into the SQL text.
            Return OpenParamTable(TableName, dbHelper.GetSelectQuery(TableName) & " where Acno = @p0 and DepositNo = @p1 order by Auto desc", pAcno, pDepositNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDeposit", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iAuto As Integer
            For Each dr As DataRow In dt.Rows
                ' Auto numbers are assigned here only on Oracle, and each added row gets a fresh
                ' value from GetNextAutoNo. On other database types this loop leaves the auto
                ' column alone.
                If dr.RowState = DataRowState.Added AndAlso DBType = DataBaseTypeEnum.ORACLE Then
                    iAuto = GetNextAutoNo(TableName)
                    dr.Item("auto") = iAuto
                    iAuto += 1
                End If
            Next dr
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListToPrint(Optional ByVal pAcno As Double = 0) As DataTable
        Dim dtList As New DataTable
        Try
            Dim Sql As String
            ' A request is ready to print while printdate is null and its status, with null read
            ' as 0, equals 1. Accounts is joined only to add the holder's Name.
            Sql = " Select a.*,b.Name from FDReprint a , Accounts b where  printdate is null " & _
                    " and " + GetIsNullForSQL() + "(a.status,0) = 1 and a.acno = b.acno "
            If IsDBNull(pAcno) Or pAcno = 0 Then
            Else
                Sql = Sql & " and a.AcNo = " & pAcno
            End If

            dtList = OpenDataTable(Sql, dtList, TableName, True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToPrint", gModuleName, True)
        End Try
    End Function
    '' Branch wise FD Reprint
    Public Function GetListByOptionForPrint(Optional ByVal pTrnType As TrnFDOptionEnum = 0, Optional ByVal pAcType As Integer = 0, Optional ByVal plngBrCode As Integer = 0, Optional ByVal pToAcType As Integer = 0) As DataTable
        Dim dtList As New DataTable
        Try
            Dim Sql As String
            ' The inner joins drop any request that has no matching deposit or account. Rows whose
            ' deposit status is 9 are excluded below.
            Sql = " Select a.*,b.Name from FDReprint a inner join depositmaster d on a.acno =d.acno and a.depositno =d.depositnumber inner join Accounts b  on a.acno =b.acno "
            If getBankNature = 20 Then
                Sql = Sql & " inner join accounttype at on d.scheme = at.code and receiptissue=1 "
            End If
            Sql = Sql & " where  a.status = 1 and a.acno = b.acno and d.acno=a.acno and d.depositnumber=a.depositno " _
                    & " and " & GetIsNullForSQL() & "(d.status,0)<>9 "

            ' A branch code of 0 returns requests from every branch.
            If plngBrCode <> 0 Then
                Sql = Sql & " and a.TransactionCode = " & plngBrCode
            End If

            ' A non-zero option limits ReprintCode to that value. With All, code-1 requests are
            ' kept only while the deposit's fdrprinted is null or 0. FDR and Reissue always
            ' require the deposit to be unprinted.
            If pTrnType <> 0 Then
                Sql = Sql & " and ReprintCode = " & pTrnType
            End If
            If pTrnType = TrnFDOptionEnum.All Then
                Sql = Sql & " and (reprintcode <>1 or ((d.fdrprinted is null or d.fdrprinted=0) and  reprintcode =1  )) "
            ElseIf pTrnType = TrnFDOptionEnum.FDR Or pTrnType = TrnFDOptionEnum.Reissue Then
                Sql = Sql & " and (d.fdrprinted is null or d.fdrprinted=0)"
            End If

            If IsDBNull(pAcType) Or IsNothing(pAcType) Or pAcType = 0 Then
            Else
                ' A pToAcType of 0 means a single type. For example, 5 and 0 gives actype = 5,
                ' while 5 and 8 gives actype 5 through 8 inclusive.
                If pToAcType <> 0 Then
                    Sql = Sql & " and b.actype between " & pAcType & " And " & pToAcType
                Else
                    Sql = Sql & " and b.actype = " & pAcType
                End If
            End If

            dtList = OpenDataTable(Sql, dtList, TableName, True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByOptionForPrint", gModuleName, True)
        End Try
    End Function

    Public Function GetListByOptionForPrintByDate(ByVal plngBrCode As Integer, ByVal dtDateofDeposit As DateTime) As DataTable
        Dim dtList As New DataTable
        Try
            Dim Sql As String

            ' This returns the same approved, unprinted requests as the option list, but for one
            ' branch and for deposits opened on the given date.
            Sql = "Select a.*,b.Name from FDReprint a,Accounts b,DepositMaster d" _
                   & " where  a.status = 1 and a.acno = b.acno" _
                   & " and d.acno=a.acno and d.depositnumber=a.depositno " _
                   & " and " & GetIsNullForSQL() & "(d.status,0)<>9" _
                   & " and a.TransactionCode = " & plngBrCode _
                   & " and d.dateofdeposit ='" & GetDateStringForSQL(dtDateofDeposit, False) _
                   & "' and (d.fdrprinted is null or d.fdrprinted=0) "

            dtList = OpenDataTable(Sql, dtList, TableName, True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByOptionForPrintByDate", gModuleName, True)
        End Try
    End Function

    Public Function GetUnAuthorisedList(Optional ByVal pAcNo As Double = 0, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim dtList As New DataTable
        Dim strSql As String
        Dim objDepartment As New dBranchMaster
        Dim Dept As Integer
        Dim strCriteria As String = ""

        Try
            dtList = objDepartment.GetRecord(pBranchCode, Nothing)

            ' When the branch enables department-wise authorisation, only requests entered by
            ' users in the caller's department (pSpr) are listed. A caller with no department gets
            ' an empty table. Rows(0) assumes that the branch record exists.
            If Not (IsDBNull(dtList.Rows(0).Item("UserDeptWiseAutho"))) Then
                If dtList.Rows(0).Item("UserDeptWiseAutho") = 1 Then
                    Dept = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)
                    If Dept > 0 Then
                        strCriteria = " and u.userdeptcode=" & Dept & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If
            strSql = " Select Auto,AcNo,DepositNo,OldReceiptNo,NewReceiptNo,AlphaCode " _
                      & " from FDReprint a, Users u where  (status is null " _
                      & " or status = 0 ) and a.operator = u.code " & strCriteria & " and a.transactioncode = " & pBranchCode

            dtList = OpenDataTable(strSql, TableName, True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function

    Public Function GetReceiptPrinting(Optional ByVal pAcno As Double = 0) As DataTable
        Dim dtList As New DataTable
        Try
            Dim Sql As String
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' The account number is turned into text and characters 5 to 7 are read as the
                ' account type code. For example, 10010050000123 gives "005", which matches code
                ' 5. The Oracle and other branches differ only in substr versus substring.
                Sql = " Select  " & GetIsNullForSQL() & "(ReceiptPrinting,0) as ReceiptPrinting,AlPhacode From Accounttype " _
                          & " where cast(substr(cast(" & pAcno & " as varchar(20)),5,3) as integer)= code  "
            Else
                Sql = " Select  " & GetIsNullForSQL() & "(ReceiptPrinting,0) as ReceiptPrinting,AlPhacode From Accounttype " _
                         & " where cast(substring(cast(" & pAcno & " as varchar(20)),5,3) as integer)= code  "
            End If

            dtList = OpenDataTable(Sql, dtList, TableName, True)
            Return dtList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReceiptPrinting", gModuleName, True)
        End Try

    End Function

    Public Function UpdateCashierAuto(ByVal pAuto As Integer, ByVal pCashierAuto As Integer) As Boolean

        Try
            Dim rst As Integer
            Dim Sql As String

            Sql = "Update FDReprint Set CashierAuto=" & pCashierAuto & " where auto = " & pAuto

            ' The affected-row count is not checked, so True comes back even when no row has that
            ' auto.
            rst = ExecuteQuery(Sql, True, 180)

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCashierAuto", gModuleName, True)
        End Try
    End Function

    Public Function IsUnAuthoRequestPending(ByVal dblAcno As Double, ByVal intDepNo As Integer) As Boolean
        Try
            Dim objCount As Object
            ' A request is pending while isauthorised is null or 0. Any such row for the account
            ' and deposit makes the result True.
            objCount = Me.ExecuteScalar("select count(*) from fdreprint  where acno =" & dblAcno & " and depositno =" & intDepNo & " and " & GetIsNullForSQL() & " (isauthorised,0)=0", True)
            If IsNothing(objCount) OrElse IsDBNull(objCount) Then
                Return False
            Else
                If CType(objCount, Integer) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsUnAuthoRequestPending", gModuleName, True)
        End Try
    End Function
End Class
