' Data access for liens held on accounts, and for the documents attached to them in LienDocuments.
' Each method builds SQL text from its arguments and runs it through the inherited OpenDataTable,
' ExecuteScalar, ExecuteQuery or UpdateDataTable helpers. Any exception is rethrown through
' LANVOVEXError, tagged with a method label and gModuleName. In most account queries, a deposit or
' serial number of zero or less drops the depositnumber filter, so every deposit of the account is
' covered. LienDocuments rows are linked to a lien by LienAuto, which matches Lien.Auto.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Methods that take an optional sQuery let the caller replace the whole generated command. When
''' sQuery is given, the key arguments are ignored.
''' </summary>
Public Class dLien
    Inherits DataCommon

    ''' <summary>
    ''' Passed with the method label to LANVOVEXError in every Catch block, so errors name this
    ''' class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLien"
    ''' <summary>
    ''' Used both as the table whose field list dbHelper builds and as the table name given to
    ''' OpenDataTable and GetNextAutoNo.
    ''' </summary>
    Protected Const TableName As String = "Lien"

    '=========================================================================================================================
    'GetRecord function opens recordset containing only one record.
    '=========================================================================================================================
    Public Function GetRecord(ByRef AutoNo As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSqlCmd As String
            ' A caller-supplied query takes priority, so AutoNo is not used at all in that case.
            If IsNothing(sQuery) = True Then
                sSqlCmd = "Select " & dbHelper.GetFieldNames(TableName) & " from Lien where Auto=" & AutoNo
            Else
                sSqlCmd = sQuery
            End If
            GetRecord = OpenDataTable(sSqlCmd, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordAcno(ByVal AcNo As Double, ByVal SerialNumber As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSqlCmd As String
            If IsNothing(sQuery) = True Then
                ' GetRecordAcno and GetList build the same filter, and neither drops the deposit
                ' filter for a zero SerialNumber. A SerialNumber of 0 matches only rows stored
                ' with depositnumber 0.
                sSqlCmd = "Select " & dbHelper.GetFieldNames(TableName) & " from Lien where Acno = " & AcNo & " and depositnumber = " & SerialNumber
            Else
                sSqlCmd = sQuery
            End If
            GetRecordAcno = OpenDataTable(sSqlCmd, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordAcno", gModuleName, True)
        End Try
    End Function


    Public Function GetList(ByRef AcNo As Double, ByVal SerialNumber As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSqlCmd As String
            If IsNothing(sQuery) = True Then
                ' Rows come back ordered by indicator, so rows with a lower indicator value come
                ' first.
                sSqlCmd = "select " & dbHelper.GetFieldNames(TableName) & " from Lien where acno = " & AcNo & " and depositnumber = " & SerialNumber & " order by indicator "
            Else
                sSqlCmd = sQuery
            End If
            GetList = OpenDataTable(sSqlCmd, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Dim AutoNo As Long
        Dim row As DataRow
        Dim RefNos As New System.Collections.Generic.Dictionary(Of Double, Integer)
        Dim AcKey As Double
        Try
            ' The next Auto is read once and then counted up in memory for each added row. With a
            ' next value of 101 and two added rows, they get 101 and 102; rows that were modified
            ' or deleted keep their own Auto.
            AutoNo = GetNextAutoNo(TableName)
            For Each row In rs.Rows
                If row.RowState = DataRowState.Added Then
                    row.Item("Auto") = AutoNo
                    ' The reference number is taken per account from rows already stored in Lien,
                    ' then incremented in memory for further added rows of the same account.
                    AcKey = CDbl(row.Item("AcNo"))
                    ' AcKey is read from the row before the call, so the lambda looks up the
                    ' reference number for this row's account.
                    row.Item("ReferanceNumber") = NextNumberInSave(RefNos, AcKey, Function() GetNextRefNo(AcKey))	'Column Already Added
                    AutoNo = AutoNo + 1
                End If
            Next
            ' UpdateDataTable runs only after every added row has its Auto and ReferanceNumber
            ' set.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function CheckExistingRefAc(ByVal dAcno As Double, ByVal SerialNumber As Int16, ByVal dLienForAcno As Double) As Boolean
        Dim lrs As DataTable
        Dim sCmdStr As String

        Try
            CheckExistingRefAc = False
            ' Only rows with indicator 0 count as an existing link between the two accounts. A
            ' SerialNumber of zero or less checks across all deposits of dAcno.
            sCmdStr = "select lienforaccount from Lien where acno=" & dAcno & " and lienforaccount=" & dLienForAcno & " and indicator=0"
            If SerialNumber > 0 Then
                sCmdStr = sCmdStr & " and depositnumber=" & SerialNumber
            End If
            lrs = OpenDataTable(sCmdStr, TableName, True)
            ' Returns True when at least one matching row exists and False otherwise; duplicates
            ' make no difference.
            If lrs.Rows.Count > 0 Then CheckExistingRefAc = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckExistingRefAc", gModuleName, True)
        End Try
    End Function

    Public Function GetDeleted_ReversalList(ByVal dAcno As Double, ByVal SerialNumber As Int16) As DataTable
        Try
            Dim sCmdStr As String
            ' The inner join to users on cancelopr means a lien row whose cancelopr has no
            ' matching users code is left out. Only rows with indicator 9 and a nonzero authorised
            ' value are returned.
            sCmdStr = "select l.auto,a.acno,a.name,l.amount,u.alphacode as cancopr " & _
                                    "from Lien l,accounts a,users u where a.acno=" & dAcno & " and l.indicator=9  and l.authorised<>0 and a.acno=l.acno " & _
                                    "and u.code=l.cancelopr"
            If SerialNumber > 0 Then
                sCmdStr = sCmdStr & " and l.depositnumber=" & SerialNumber
            End If
            GetDeleted_ReversalList = OpenDataTable(sCmdStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDeleted_ReversalList", gModuleName, True)
        End Try
    End Function

    Public Function GetAuthorisedList(ByVal dAcno As Double, ByVal SerialNumber As Int16) As DataTable
        Dim sCmdStr As String
        Try
            ' Selects rows whose indicator and authorised are both 0 or null, since
            ' GetIsNullForSQL turns nulls into 0. The accounttype join keeps only types whose
            ' currency code matches the account's, compared case-insensitively.
            sCmdStr = "select " & dbHelper.GetFieldNames(TableName, "l") & _
                              ",u.alphacode as notingopr,at.alphacode,a.currencycode from Lien l,accounttype at,accounts a,users u where at.code=a.actype and a.acno=" & dAcno & _
                              " and " & GetIsNullForSQL() & "(l.indicator,0)=0 and " & GetIsNullForSQL() & "(l.authorised,0)=0 and a.acno=l.acno and " & _
                              "UPPER(a.currencycode)=UPPER(at.currencycode) and u.code=l.notingopr "
            If SerialNumber > 0 Then
                sCmdStr = sCmdStr & " and l.depositnumber=" & SerialNumber
            End If
            ' The order is by auto, so liens come back in the order their Auto numbers were
            ' assigned.
            sCmdStr = sCmdStr & " order by auto"
            GetAuthorisedList = OpenDataTable(sCmdStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAuthorisedList", gModuleName, True)
        End Try
    End Function

    Public Function GetTotalLienAmount(ByVal dblAcNo As Double, ByVal DepositNumber As Int16) As Decimal
        Dim sCmdStr As String
        Dim rs As DataTable
        Try
            ' Sums every row except those with indicator 9, which GetTotalLienCancelledAmt sums
            ' instead. The two totals together cover all rows for the account and deposit filter.
            sCmdStr = "select sum(amount) from Lien where acno=" & dblAcNo
            If DepositNumber > 0 Then
                sCmdStr = sCmdStr & " and depositnumber=" & DepositNumber
            End If
            sCmdStr = sCmdStr & " and indicator<>9"
            rs = OpenDataTable(sCmdStr, TableName, True)
            If rs.Rows.Count > 0 Then
                ' SUM gives NULL when no rows match, so that case falls through to return 0 rather
                ' than failing the Decimal conversion.
                If IsDBNull(rs.Rows(0).Item(0)) = False Then
                    GetTotalLienAmount = rs.Rows(0).Item(0)
                    Exit Function
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalLienAmount", gModuleName, True)
        End Try
    End Function

    Public Function GetTotalLienCancelledAmt(ByVal dblAcNo As Double, ByVal DepositNumber As Int16) As Decimal
        Dim sCmdStr As String
        Dim rs As DataTable
        Try
            sCmdStr = "select sum(amount) from Lien where acno=" & dblAcNo
            If DepositNumber > 0 Then
                sCmdStr = sCmdStr & " and depositnumber=" & DepositNumber
            End If
            ' The same query as GetTotalLienAmount, but limited to indicator 9 rows; an empty set
            ' also returns 0.
            sCmdStr = sCmdStr & " and indicator=9"
            rs = OpenDataTable(sCmdStr, TableName, True)
            If rs.Rows.Count > 0 Then
                If IsDBNull(rs.Rows(0).Item(0)) = False Then
                    GetTotalLienCancelledAmt = rs.Rows(0).Item(0)
                    Exit Function
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalLienCancelledAmt", gModuleName, True)
        End Try
    End Function


    Public Function GetNextRefNo(ByVal dblAcNo As Double) As Int16
        Try
            Dim rs As DataTable
            ' MAX over no rows gives NULL, which becomes 1 below. If stored reference numbers for
            ' the account are 3 and 5, the result is 6. Gaps are not reused.
            rs = OpenDataTable("select max(referancenumber)+ 1 as NewValue from Lien where acno=" & dblAcNo, "", True)
            If rs.Rows.Count > 0 Then
                ' If the query returned no row at all, the function keeps its default value of 0.
                GetNextRefNo = IIf(IsDBNull(rs.Rows(0).Item(0)) = True, 1, rs.Rows(0).Item(0))
            End If
            rs = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextRefNo", gModuleName, True)
        End Try
    End Function


    '-------------------------------------------------------------------------------------------------
    ' Purpose			:	Funtion Returns count for UnAuthorised Orders for DayEnd
    ' Inputs			:	BranchID and Authorisation Type
    ' Outputs			:	Returns Integer
    '-------------------------------------------------------------------------------------------------
    Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal iAuthoLien As AuthoIDEnum) As Integer
        Dim sCmdStr As String
        Dim rs As DataTable
        Try
            ' Counts rows with a nonzero authorised value for the branch. LienNoting narrows the
            ' count to indicator 0, LienRelease narrows it to indicator 9 with a nonzero
            ' cancelopr, and any other enum value keeps the unfiltered count.
            sCmdStr = "select count(*) as reccount from Lien where authorised<>0 and branchcode=" & lgBranchId
            If (iAuthoLien = AuthoIDEnum.LienNoting) Then
                sCmdStr = sCmdStr & " and indicator=0"
            ElseIf (iAuthoLien = AuthoIDEnum.LienRelease) Then
                sCmdStr = sCmdStr & " and indicator=9 and " & GetIsNullForSQL() & "(cancelopr,0) <> 0"
            End If
            rs = OpenDataTable(sCmdStr, TableName, True)
            If rs.Rows.Count > 0 Then
                ' A count of zero skips the Return, so the function yields its default Integer,
                ' which is also 0.
                If IsDBNull(rs.Rows(0).Item(0)) = False AndAlso rs.Rows(0).Item(0) > 0 Then
                    Return rs.Rows(0).Item(0)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
        End Try
    End Function


    '=========================================================================================================================
    'GetLienListRsForPassBook function gets a Recordset of Lien for Passbook Printing
    '=========================================================================================================================
    Public Function GetLienListRsForPassBook(ByVal dblStAcno As Double, ByVal dblEdAcno As Double, ByVal intStDepNo As Short, ByVal intEdDepNo As Short) As DataTable
        Dim sCmdStr As String

        Try
            sCmdStr = ""

            ' Both branches select the same rows. The Oracle branch quotes the Date alias because
            ' DATE is a reserved word there. For any other DBType, sCmdStr stays as the empty
            ' string set above.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                sCmdStr = "Select Acno, Amount, NotingDate as Date, " & _
                           "CancelDate as Validity, LienForAccount from Lien where acno Between " & dblStAcno & " And " & dblEdAcno & _
                           " And DepositNumber Between " & intStDepNo & " And " & intEdDepNo & " And Indicator<>9 And Authorised=0 " & _
                           "Order By Acno,DepositNumber"
            ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                sCmdStr = "Select Acno, Amount, NotingDate as ""Date"", " & _
                           "CancelDate as Validity, LienForAccount from Lien where acno Between " & dblStAcno & " And " & dblEdAcno & _
                           " And DepositNumber Between " & intStDepNo & " And " & intEdDepNo & " And Indicator<>9 And Authorised=0 " & _
                           "Order By Acno,DepositNumber"
            End If

            GetLienListRsForPassBook = OpenDataTable(sCmdStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienListRsForPassBook", gModuleName, True)
        End Try
    End Function

    Public Function GetLienRefAcno_Name(ByVal pAcno As Double, ByVal pDepNo As Int16, ByRef pOutLienAc As Double, ByRef sOutAcName As String)
        Dim sCmdStr As String
        Dim rs As DataTable
        Try
            ' The inner join to accounts skips liens whose lienforaccount has no accounts row.
            ' Only the first returned row is used, so with several active liens the one reported
            ' depends on the database's row order.
            sCmdStr = "select l.lienforaccount,a.name from Lien l,accounts a where l.acno=" & pAcno & " and l.lienforaccount=a.acno"
            If pDepNo > 0 Then
                sCmdStr = sCmdStr & " and l.depositnumber=" & pDepNo
            End If
            sCmdStr = sCmdStr & " and l.indicator<>9"
            rs = OpenDataTable(sCmdStr, TableName, True)
            ' When nothing matches, both output arguments are reset to 0 and an empty string.
            ' Callers therefore always get defined values, and the function itself returns
            ' nothing.
            If rs.Rows.Count <= 0 Then
                pOutLienAc = 0
                sOutAcName = ""
                Exit Function
            End If
            pOutLienAc = rs.Rows(0).Item("lienforaccount")
            ' A null account name is handed back as an empty string.
            sOutAcName = IIf(IsDBNull(rs.Rows(0).Item("name")), "", rs.Rows(0).Item("name"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienRefAcno_Name", gModuleName, True)
        End Try
    End Function


    Public Function GetLienRefList(ByVal pAcno As Double, ByVal pDepNo As Int16) As DataTable
        Dim sCmdStr As String
        Dim rs As DataTable
        Try
            ' Unlike GetLienRefAcno_Name, this uses a left outer join, so liens whose referenced
            ' account is missing still appear, with a null name.
            sCmdStr = "select l.lienforaccount,a.name,l.amount from Lien l left outer join accounts a on " & _
                                      " l.lienforaccount=a.acno where l.acno=" & pAcno
            If pDepNo > 0 Then
                sCmdStr = sCmdStr & " and l.depositnumber=" & pDepNo
            End If
            sCmdStr = sCmdStr & " and l.indicator<>9"
            rs = OpenDataTable(sCmdStr, TableName, True)
            GetLienRefList = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienRefList", gModuleName, True)
        End Try
    End Function

    Public Function GetLienListFromRefAc(ByVal pAcno As Double) As DataTable
        Dim sCmdStr As String
        Dim rs As DataTable
        Try
            ' The reverse lookup of the ones above: it finds the liens that point at pAcno through
            ' lienforaccount, excluding indicator 9, with the name taken from the lien's own
            ' account.
            sCmdStr = "select l.acno,l.depositnumber,a.name,l.amount from Lien l,accounts a where l.lienforaccount=" & pAcno & " and l.acno=a.acno and l.indicator<>9"
            rs = OpenDataTable(sCmdStr, TableName, True)
            GetLienListFromRefAc = rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienListFromRefAc", gModuleName, True)
        End Try
    End Function


    Public Function GetListForLienQuery(ByVal pAcno As Double, ByVal pDepositNo As Short) As DataTable
        Dim sCmdStr As String
        Try
            ' Each user code is left-joined separately, so a missing operator or supervisor gives
            ' a null alpha code instead of dropping the lien. The deposit filter is always applied
            ' here, even for a zero pDepositNo.
            sCmdStr = "Select " & dbHelper.GetFieldNames(TableName, "L") & ", a.Name as AcName, " & _
                " UO.AlphaCode as NotOpr,US.AlphaCode as NotSpr, " & _
                " UCO.AlphaCode as CanOpr,UCS.AlphaCode as CanSpr " & _
                " From Accounts A, Lien L  Left Outer Join users UO on L.NotingOpr=UO.Code Left Outer Join users US On L.NotingSpr=US.Code " & _
                " Left Outer Join users UCO on L.CancelOpr=UCO.Code Left Outer Join users UCS On L.CancelSpr=UCS.Code " & _
                " where a.acno=" & pAcno & " and L.depositnumber=" & pDepositNo & " and a.acno=L.acno " & _
                " and " & GetIsNullForSQL() & "(L.authorised,0)=0" & _
                " order By L.Auto"

            GetListForLienQuery = OpenDataTable(sCmdStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForLienQuery", gModuleName, True)
        End Try
    End Function

    Public Function GetDepositAcnoFromRefAcno(ByVal pAcno As Double, ByVal pScheme As Integer) As Double
        Try
            Dim sCmdStr As String
            Dim rs As Object
            ' Among deposits of the given scheme that carry a lien pointing at pAcno, the highest
            ' deposit account number is returned.
            sCmdStr = "select max(d.Acno) as Acno from lien l,depositmaster d where l.acno =d.acno and l.depositnumber = d.depositnumber " & _
                           " and d.scheme = " & pScheme & " and l.lienforaccount = " & pAcno
            rs = ExecuteScalar(sCmdStr, True)
            ' ExecuteScalar can return Nothing when there is no result row, or DBNull from MAX
            ' over an empty set. Both become 0.
            If IsNothing(rs) = True OrElse IsDBNull(rs) = True Then
                Return 0
            End If
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositAcnoFromRefAcno", gModuleName, True)
        End Try
    End Function

    Public Function GetDepositAcnoFromRefCustNo(ByVal pBranchCode As Integer, ByVal pCustNo As Integer, ByVal pScheme As Integer) As Double
        Try
            Dim sCmdStr As String
            Dim rs As Object
            ' Looks up the highest deposit account number in the scheme whose account belongs to
            ' the customer number. Lien is not part of this query, and a missing result gives 0 as
            ' above.
            sCmdStr = "select max(d.Acno) as Acno from depositmaster d, Accounts a where a.acno =d.acno " & _
                           " and d.scheme = " & pScheme & " and a.customernumber = " & pCustNo
            rs = ExecuteScalar(sCmdStr, True)
            If IsNothing(rs) = True OrElse IsDBNull(rs) = True Then
                Return 0
            End If
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositAcnoFromRefAcno", gModuleName, True)
        End Try
    End Function

    Public Function AuthoriseLienDetails(ByVal mPass As Int16, ByVal pLienAuto As Integer, ByVal pIsCancelMode As Boolean, ByVal pWorkingDate As Date, ByVal pTerminalID As Integer, ByVal pSupervisor As Integer) As Boolean
        Dim sCmdString As String
        Try
            ' Pass 1 authorises pending documents whose authorised value is 0 or 2, leaving status
            ' unchanged. The cancel flag picks IsForCancel=1 rows, or otherwise rows where it is
            ' null or 0.
            If mPass = 1 Then
                sCmdString = "Update LienDocuments set Authorised=1," & _
                                                "AuthoDate='" & GetDateStringForSQL(pWorkingDate, False) & "'," & _
                                                "AuthoNode=" & pTerminalID & "," & _
                                                "AuthoTime=" & IIf(DBType = DataBaseTypeEnum.ORACLE, "sysdate", "getdate()") & "," & _
                                                "AuthoOpr=" & pSupervisor & _
                                                " where (authorised=0 or authorised=2) and LienAuto=" & pLienAuto & IIf(pIsCancelMode = True, " and IsForCancel=1 ", " and (IsForCancel is null or IsForCancel=0) ")
                ' Each update runs with a 180 timeout. An error in any of them reaches the Catch
                ' block, so the method only returns True when every statement ran. It returns True
                ' even if no rows were changed.
                ExecuteQuery(sCmdString, True, 180)
            Else
                ' In other passes, unauthorised status 0 documents move to status 9. The next
                ' statement moves status 9 documents with authorised 2 back to status 0. Both set
                ' Authorised=1, so a row changed by one update cannot match the other's filter,
                ' and their order does not matter.
                sCmdString = "Update LienDocuments set status=9, Authorised=1," & _
                                                "AuthoDate='" & GetDateStringForSQL(pWorkingDate, False) & "'," & _
                                                "AuthoNode=" & pTerminalID & "," & _
                                                "AuthoTime=" & IIf(DBType = DataBaseTypeEnum.ORACLE, "sysdate", "getdate()") & "," & _
                                                "AuthoOpr=" & pSupervisor & _
                                                " where status=0 and authorised=0 and LienAuto=" & pLienAuto & IIf(pIsCancelMode = True, " and IsForCancel=1 ", " and (IsForCancel is null or IsForCancel=0) ")
                ExecuteQuery(sCmdString, True, 180)

                sCmdString = "Update LienDocuments set status=0, Authorised=1," & _
                                                "AuthoDate='" & GetDateStringForSQL(pWorkingDate, False) & "'," & _
                                                "AuthoNode=" & pTerminalID & "," & _
                                                "AuthoTime=" & IIf(DBType = DataBaseTypeEnum.ORACLE, "sysdate", "getdate()") & "," & _
                                                "AuthoOpr=" & pSupervisor & _
                                                " where status=9 and authorised=2 and LienAuto=" & pLienAuto & IIf(pIsCancelMode = True, " and IsForCancel=1 ", " and (IsForCancel is null or IsForCancel=0) ")
                ExecuteQuery(sCmdString, True, 180)
            End If

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AuthoriseLienDetails", gModuleName, True)
        End Try
    End Function

    Public Function GetLienDocumentListByAcNo(ByVal pAcNo As Int64, ByVal pDepNo As Short, ByVal pIsCancelMode As Boolean) As DataTable
        Try
            Dim sCmdStr As String
            ' A document is listed if its status is not 9, or if it is status 9 with authorised 2,
            ' the case the second pass update above returns to status 0. A pDepNo of zero or less
            ' lists documents for every deposit of the account.
            sCmdStr = "Select s.DocId,s.EntryDate,s.FileName,s.EntryOpr,u.AlphaCode as EnteryAlpha,s.Status,S.Authorised,s.IsForCancel,s.LienAuto,l.ReferanceNumber  " & _
                                  " From lien l, LienDocuments s left outer join users u " & _
                                  " on s.EntryOpr=u.code where s.LienAuto=l.auto and l.AcNo=" & pAcNo & IIf(pDepNo > 0, " and l.DepositNumber=" & pDepNo, "") & _
                                  " and (s.status<>9 or (s.authorised=2 and s.status=9)) " & IIf(pIsCancelMode = True, " and s.IsForCancel=1 ", " and (s.IsForCancel is null or s.IsForCancel=0) ") & _
                                  " order by s.DocId"
            GetLienDocumentListByAcNo = OpenDataTable(sCmdStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienDocumentList", gModuleName, True)
        End Try
    End Function

    Public Function GetLienDocumentRecord(ByVal pAcNo As Int64, ByVal pDepNo As Short, ByVal pIsCancelMode As Boolean) As DataTable
        Try
            Dim sCmdStr As String
            ' Returns the full LienDocuments rows for every lien of the account and deposit that
            ' matches the cancel flag. The table is named LienDocuments, so these rows can go back
            ' through InsertUpdateRecordLienDocuemnt.
            sCmdStr = "Select s.* from lien l, LienDocuments s where s.LienAuto=l.auto and l.AcNo=" & pAcNo & IIf(pDepNo > 0, " and l.DepositNumber=" & pDepNo, "") & _
                IIf(pIsCancelMode = True, " and s.IsForCancel=1 ", " and (s.IsForCancel is null or s.IsForCancel=0) ")
            GetLienDocumentRecord = OpenDataTable(sCmdStr, "LienDocuments", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienDocumentRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecordLienDocuemnt(ByVal dt As DataTable) As Boolean
        Try
            ' Unlike InsertUpdateRecord, no Auto or reference numbers are assigned here. The table
            ' is saved exactly as the caller prepared it.
            InsertUpdateRecordLienDocuemnt = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecordLienDocuemnt", gModuleName, True)
        End Try
    End Function


    Public Function GetLienDocumentRecordByDocId(ByVal pDocId As Integer, ByVal pIsCancelMode As Boolean) As DataTable
        Try
            Dim sCmdStr As String
            ' Only the file name and the document content are read, for a single DocId.
            sCmdStr = "select Filename,Document From LienDocuments where DocId=" & pDocId
            GetLienDocumentRecordByDocId = OpenDataTable(sCmdStr, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienDocumentRecordByDocId", gModuleName, True)
        End Try
    End Function

End Class
