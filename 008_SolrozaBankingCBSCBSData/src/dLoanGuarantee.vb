' Data-access classes for loan guarantees, loan insurance, account-type recovery parameters,
' caller, field and collector work details, and constituent banks, branches and DD/cheque entries,
' each tied to a main table named by its TableName constant. Reads build a SQL string, or take one
' supplied by the caller, and pass it to the inherited OpenDataTable. Writes pass an edited
' DataTable to the inherited UpdateDataTable. Several InsertUpdateRecord methods first number the
' newly added rows from a next-key value read from the database, so callers add rows and let this
' layer set the key. Every failure is wrapped by basGen.LANVOVEXError with the method and module
' names and rethrown.
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Reads and saves LoanGuaranteeMast rows, keyed by the Auto column that InsertUpdateRecord fills
''' in.
''' </summary>
Public Class dLoanGuaranteeMast
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "LoanGuaranteeMast"
    ''' <summary>
    ''' gModuleName is passed with the method name to the error wrapper so a failure can be traced
    ''' to its class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanGuaranteeMast"

    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            ' A blank or whitespace-only sQuery gets the default lookup by Auto; any other sQuery
            ' runs as given and Auto is ignored.
            If sQuery.Trim = "" Then
                sQuery = " select * from " & TableName & " where auto = " & Auto.ToString()
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            ' The wrapped exception is thrown instead of the original, so callers catch what
            ' LANVOVEXError returns.
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim n As Integer
            ' GetNextAutoNo is read once per save, before the loop, so added rows get consecutive
            ' numbers from it; e.g. if it returns 41, three added rows get 41, 42 and 43.
            n = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                ' Only rows in the Added state are numbered; modified and deleted rows keep their
                ' stored Auto.
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = n
                    n += 1
                End If
            Next
            ' The Boolean from UpdateDataTable is passed back unchanged.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pAcno As Double) As DataTable
        Try
            ' Returns every row of the table in Auto order.
            Dim sQuery As String = "Select * from " & TableName & " order by Auto"

            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class

''' <summary>
''' Loan guarantee rows looked up by account number; unlike the master class, no key is assigned on
''' save.
''' </summary>
Public Class dLoanGuarantee
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "LoanGuarantee"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanGuarantee"

    Public Function GetRecord(ByVal pAcno As Double, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = " select * from " & TableName & " where Acno = " & pAcno
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' No key is generated here, so added rows must already carry their key columns.
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal pAcno As Double) As DataTable
        Try
            ' Status 9 rows are left out; because the test is a plain status <> 9, rows with a
            ' null status are dropped too under SQL comparison rules.
            Dim sQuery As String = "Select * from " & TableName & " where status <> 9 order by AcNo "
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetUnauthorisedList(ByVal pBranchCode As Integer) As DataTable
        Try
            ' Joins accounts, guarantees and users so each pending guarantee comes with branch,
            ' account name, claim amount and the operator's alphacode. Authorised and status are
            ' wrapped by the GetIsNullForSQL function with 0, so a null authorised counts as
            ' pending and a null status is kept. Only the given branch is listed, and a guarantee
            ' whose opr has no users row is dropped by the join.
            Dim sQuery As String = "select a.Branchcode,a.Acno,a.Name,l.ClaimAmount,u.alphacode as Operator from accounts a,loanguarantee l,users u where a.acno=l.acno and " & GetIsNullForSQL() & "(l.authorised,0) =0 and " & GetIsNullForSQL() & "(l.status,0) <> 9 and  u.code=l.opr and  a.branchcode = " & pBranchCode & " order by a.acno"
            GetUnauthorisedList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUnauthorisedList", gModuleName, True)
        End Try
    End Function

End Class

''' <summary>
''' Recovery parameters per account type; rows are saved as edited, with no key generation.
''' </summary>
Public Class dAcTypeRecoveryPara
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "AcTypeRecoveryPara"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAcTypeRecoveryPara"

    Public Function GetRecord(ByVal pAcType As Short, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = " select * from " & TableName & " where actype = " & pAcType
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


End Class
''' <summary>
''' Caller work details fetched by callid; InsertUpdateRecord saves the table without assigning
''' keys.
''' </summary>
Public Class dCallerWorkDetail
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "CallerWorkDetail"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCallerWorkDetail"

    Public Function GetRecord(ByVal pcallid As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = " select * from " & TableName & " where callid = " & pcallid
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class

''' <summary>
''' Field work details fetched by Fieldid; added rows must already hold their keys when saved.
''' </summary>
Public Class dFieldOffWorkDetail
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "FieldOffWorkDetail"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFieldOffWorkDetail"

    Public Function GetRecord(ByVal pFieldid As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = " select * from " & TableName & " where Fieldid = " & pFieldid
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class

''' <summary>
''' Collector work details fetched by Collid; added rows must already hold their keys when saved.
''' </summary>
Public Class dCollectorWorkDetail
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "CollectorWorkDetail"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCollectorWorkDetail"

    Public Function GetRecord(ByVal pCollid As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = " select * from " & TableName & " where Collid = " & pCollid
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
End Class

''' <summary>
''' LoanInsurance rows keyed by Auto, plus a per-customer summary of insurance against current loan
''' limits.
''' </summary>
Public Class dLoanInsurance
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "LoanInsurance "
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanInsurance "

    Public Function GetRecord(ByVal Auto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' The default query names the table directly rather than going through TableName.
                sQuery = "Select * from LoanInsurance where auto = " & Auto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' Auto is filled in here only when DBType is ORACLE; for other database types the rows
            ' reach UpdateDataTable with whatever Auto they already hold.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Dim n As Integer
                n = GetNextAutoNo(TableName)
                For Each dr As DataRow In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr("Auto") = n
                        n += 1
                    End If
                Next
            End If
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetTotalInsuranceAndLimit(ByVal mCustNo As Long, ByVal mWorkDate As Date) As DataTable
        Try
            ' Subquery l totals limitaccount amounts per account for limits not in status 9 with a
            ' renewal date on or after mWorkDate, formatted by GetDateStringForSQL. It is joined
            ' by inner joins to the customer's live accounts and live insurance rows, so a
            ' customer without such an account and limit gets no row at all.
            Dim sQuery As String = "select custno,count(*) as NoOfPolicy,sum(insuranceamount) as insuranceamount,sum(LimitAmount) as LimitAmount  from LoanInsurance i, accounts a, (select acno,sum(amount) as LimitAmount  from limitaccount where renewaldate >='" & GetDateStringForSQL(mWorkDate, False) & "' and status <> 9 group by acno ) l  where i.custno=a.customernumber and a.acno =l.acno and a.status <> 9 and  i.status <> 9 and i.Custno= " & mCustNo & " group by custno "

            GetTotalInsuranceAndLimit = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
End Class

#Region "Constituent"
''' <summary>
''' Constituent banks keyed by BankCode, with lookups by account and GL account and list queries
''' filtered by the IsMas column.
''' </summary>
Public Class dConstituentBank
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "ConstituentBank"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dConstituentBank"

    Public Function GetRecord(ByRef PrimKey As Int16, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' sQuery is ByRef, so when it is blank the caller's variable receives the query
                ' text built from dbHelper.GetSelectQuery.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where bankcode = " & PrimKey
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecord(ByRef PrimKey As Int16, ByVal AcNo As Long, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' An AcNo of zero or less falls back to the bank-code-only lookup, passing sQuery
            ' along.
            If AcNo <= 0 Then
                Return GetRecord(PrimKey, sQuery)
            End If
            If sQuery.Trim = "" Then
                ' A null AcNo reads as 0 here, and AcNo is positive at this point, so banks
                ' without an account number never match.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where bankcode = " & PrimKey & " AND " & GetIsNullForSQL() & "(AcNo,0)=" & AcNo
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetRecordByGlAcNo(ByRef pGlAcNo As Double, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' Several rows come back if more than one bank shares the GL account.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where GlAcNo = " & pGlAcNo
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByGlAcNo", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim n As Double
            ' GetAutoNo gives the highest BankCode plus one, and added rows count up from it; e.g.
            ' with a highest code of 7, two added banks get 8 and 9.
            n = GetAutoNo()
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("BankCode") = n
                    n += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal SelectionCriteria As EnumClass.myListOptions) As DataTable
        Try
            Dim sQuery As String = ""
            ' Codes returns only BankCode, CodesAndNames adds Name, and Extended returns the
            ' column list from dbHelper.GetSelectQuery.
            Select Case SelectionCriteria
                Case EnumClass.myListOptions.Codes
                    sQuery = "Select BankCode From ConstituentBank"
                Case EnumClass.myListOptions.CodesAndNames
                    sQuery = "Select BankCode,Name From ConstituentBank"
                Case EnumClass.myListOptions.Extended
                    sQuery = dbHelper.GetSelectQuery(TableName)
            End Select
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            ' The null substitute wraps max, so an empty table yields 0+1 = 1.
            GetAutoNo = CInt(ExecuteScalar(" select " & GetIsNullForSQL() & "(max(Bankcode),0)+1 as Bankcode from " & TableName, True))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetListByName(Optional ByVal bytisMas As Byte = 0, Optional ByVal blnAll As Boolean = False) As DataTable
        Try
            Dim sQuery As String = ""
            ' The Oracle branch uses || and nvl, the other branch + and isnull; both build the
            ' same columns.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                ' blnAll takes precedence and returns every bank whatever bytisMas holds.
                If blnAll = True Then
                    sQuery = " Select Name || '-' || cast(BankCode as varchar(10)) as Name,Acno  From ConstituentBank"
                ElseIf bytisMas = 0 Then
                    ' bytisMas 0 also matches banks whose IsMas is null. Name shows as name, dash,
                    ' code; e.g. bank "City" with code 12 appears as "City-12".
                    sQuery = " Select Name || '-' || cast(BankCode as varchar(10)) as Name,Acno  From ConstituentBank where nvl(IsMas,0)=0"
                ElseIf bytisMas = 1 Then
                    ' For IsMas 1 and 2 the Acno column becomes text: the account number cast to
                    ' char(13), a colon, then the bank code, so one value carries both keys.
                    sQuery = " Select Name || '-' || cast(BankCode as varchar(10)) as Name,cast(Acno as char(13)) || ':' || cast(bankcode as varchar(5)) as Acno  From ConstituentBank  where nvl(IsMas,0)=1 "
                ElseIf bytisMas = 2 Then
                    sQuery = " Select Name || '-' || cast(BankCode as varchar(10)) as Name,cast(Acno as char(13)) || ':' || cast(bankcode as varchar(5)) as Acno  From ConstituentBank  where nvl(IsMas,0)=2 "
                End If
            Else
                If blnAll = True Then
                    sQuery = " Select Name + '-' + cast(BankCode as varchar(10)) as Name,Acno  From ConstituentBank"
                ElseIf bytisMas = 0 Then
                    sQuery = " Select Name + '-' + cast(BankCode as varchar(10)) as Name,Acno  From ConstituentBank where isnull(IsMas,0)=0"
                ElseIf bytisMas = 1 Then
                    sQuery = " Select Name + '-' + cast(BankCode as varchar(10)) as Name,cast(Acno as char(13)) + ':' + cast(bankcode as varchar(5)) as Acno  From ConstituentBank  where isnull(IsMas,0)=1"
                ElseIf bytisMas = 2 Then
                    sQuery = " Select Name + '-' + cast(BankCode as varchar(10)) as Name,cast(Acno as char(13)) + ':' + cast(bankcode as varchar(5)) as Acno  From ConstituentBank  where isnull(IsMas,0)=2"
                End If
            End If
            GetListByName = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByName", gModuleName, True)
        End Try
    End Function


    Public Function GetListByConstBankListForMAS_AIMAS(ByVal mMAS As Short) As DataTable
        Try
            ' A null ismas counts as 0, so mMAS 0 also returns banks with no IsMas set.
            GetListByConstBankListForMAS_AIMAS = OpenDataTable(" select Bankcode,Name from constituentbank where " & GetIsNullForSQL() & "(ismas,0) = " & mMAS, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByConstBankListForMAS_AIMAS", gModuleName, True)
        End Try
    End Function

    Public Function GetConstituentAcNoNameList(Optional ByVal bytisMas As Byte = 0) As DataTable
        Try
            Dim sQuery As String = ""
            sQuery = "select distinct c.acno,a.name from ConstituentBank c, accounts a where c.acno=a.acno"
            ' Here bytisMas 0 applies no IsMas filter, unlike GetListByName where 0 selects IsMas
            ' 0 or null; distinct drops repeats when banks share an account.
            If bytisMas > 0 Then
                sQuery = sQuery & " and " & GetIsNullForSQL() & "(IsMas,0)=" & bytisMas
            End If
            GetConstituentAcNoNameList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetConstituentAcNoNameList", gModuleName, True)
        End Try
    End Function
End Class

''' <summary>
''' Branches of constituent banks, keyed by bank code CBCode plus branch code CBrcode, with branch
''' codes numbered within each bank.
''' </summary>
Public Class dConstituentBranch
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "ConstituentBranch"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dConstituentBranch"

    Public Function GetRecord(ByVal BankCode As Short, ByVal BranchCode As Integer) As DataTable
        Dim dt As DataTable = Nothing
        Try
            ' Both key parts are needed, since per-bank numbering lets the same CBrcode recur
            ' under different banks.
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " WHERE CBCode=" & BankCode & " AND CBrcode = " & BranchCode
            dt = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return dt
    End Function

    Public Function GetListWithAcNoBankCode() As DataTable
        Try
            ' An inner join, so banks without branches are not listed.
            GetListWithAcNoBankCode = OpenDataTable("Select a.BankCode,a.name as BankName, b.CBrCode, b.Name as BranchName , a.GlAcNo From ConstituentBank a inner join  ConstituentBranch b on a.BankCode = b.CBCode ", TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListWithAcNoBankCode", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim n As Double
            ' n starts at 0, so the first added row triggers the number lookup and later added
            ' rows continue from it.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If n = 0 Then
                        ' Numbering follows the CBCode of the first added row; e.g. if bank 3's
                        ' highest branch is 5, added rows get 6, 7 and so on, so rows added in one
                        ' save are expected to belong to that bank.
                        n = GetAutoNo(CLng(dr("CBCode")))
                    End If
                    dr("CBrcode") = n
                    n += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListByConstBankCode(ByVal pBankCode As Integer) As DataTable
        Try
            GetListByConstBankCode = OpenDataTable(" Select b.CBrCode, b.Name as BranchName From ConstituentBank a inner join ConstituentBranch b on a.BankCode = b.CBCode and a.bankcode =  " & pBankCode, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByConstBankCode", gModuleName, True)
        End Try
    End Function

    Public Function GetListByConstBankCodeForMAS_AIMAS(ByVal pBankCode As Integer, ByVal mMAS As Short) As DataTable
        Try
            ' A branch is returned only if both it and its bank have the given ismas value, nulls
            ' counted as 0.
            GetListByConstBankCodeForMAS_AIMAS = OpenDataTable(" Select b.CBrCode, b.Name as BranchName From ConstituentBank a inner join ConstituentBranch b on a.BankCode = b.CBCode and a.bankcode =  " & pBankCode & " and " & GetIsNullForSQL() & "(a.ismas,0) = " & mMAS & " and " & GetIsNullForSQL() & "(b.ismas,0) = " & mMAS, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByConstBankCodeForMAS_AIMAS", gModuleName, True)
        End Try
    End Function


    Public Function GetAutoNo() As Integer
        Try
            ' Takes the highest CBrcode across all banks; InsertUpdateRecord uses the per-bank
            ' overload below.
            GetAutoNo = CInt(ExecuteScalar(" select " & GetIsNullForSQL() & "(max(CBrcode),0)+1 as CBrcode from " & TableName, True))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

    Public Function GetAutoNo(ByVal lngCBCode As Long) As Integer
        Try
            ' Filtering on cbcode lets each bank start its branch codes at 1.
            GetAutoNo = CInt(ExecuteScalar(" select " & GetIsNullForSQL() & "(max(CBrcode),0)+1 as CBrcode from " & TableName & " where cbcode = " & lngCBCode, True))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        End Try
    End Function

End Class

''' <summary>
''' Constituent bank DD and cheque entries keyed by Auto, also found by instrument number.
''' </summary>
Public Class dConstituentDDChq
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

    Private Const TableName As String = "ConstituentDDChq"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dConstituentDDChq"

    Public Function GetRecord(ByVal auto_Renamed As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where auto = " & auto_Renamed
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim n As Integer
            ' Same numbering as the guarantee master: consecutive Auto values from GetNextAutoNo,
            ' given to Added rows only.
            n = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = n
                    n += 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetRecordByInstrumentNumber(ByVal pInstrumentNumber As Integer) As DataTable

        Try
            ' Every row carrying that instrument number is returned, not just one.
            Dim sQuery As String = dbHelper.GetSelectQuery(TableName) & " where InstrumentNumber = " & pInstrumentNumber
            GetRecordByInstrumentNumber = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByInstrumentNumber", gModuleName, True)
        End Try
    End Function
End Class
#End Region
