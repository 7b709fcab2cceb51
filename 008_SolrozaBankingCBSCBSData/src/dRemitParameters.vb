' Reads and maintains remittance parameter rows in RemitParameters and the per-branch
' RemitBrParameters table, each row keyed by a remittance type and an account code. Read methods
' build SQL text from the type and account number and hand it to OpenDataTable or ExecuteScalar
' from DataCommon. Where the syntax differs, DBType picks between SQL Server and Oracle forms.
' Several methods take a caller-built query in sQuery that replaces the generated one. Saving goes
' through UpdateDataTable on a table the caller has already edited, while deletion removes
' matching rows from both tables in one batch.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSDatamaster
Imports Solroza.Banking.CBS.Enums
Public Class dRemitParameters
	Inherits DataCommon
	
	Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRemitParameters"
	Protected Const TableName As String = "RemitParameters"
	Protected Const TableName1 As String = "RemitBrParameters"
	
	
    ''' <summary>
    ''' Returns type, description and accountcode of every parameter row for RemitType, ordered by
    ''' account code. When sQuery is not Nothing it is run verbatim instead, and the result table is
    ''' named RemitParameters either way.
    ''' </summary>
    Public Function GetList(ByVal RemitType As EnumClass.RemittanceParam, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim Str As String
            If IsNothing(sQuery) Then
                ' The enum is cast to its integer value so the SQL compares against the stored
                ' numeric type.
                Str = "select type,description,accountcode from RemitParameters where type=" & CInt(RemitType) & " Order by accountcode"
            Else
                Str = sQuery
            End If
            GetList = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fetches at most one parameter row. It filters on type only when RemitType is non-zero and on
    ''' account code only when AcNo is non-zero, so with both zero the first row the database
    ''' returns comes back.
    ''' </summary>
    Public Function GetRecord(ByRef RemitType As EnumClass.RemittanceParam, ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sCondition As String = ""
            Dim Str As String = ""
            If IsNothing(sQuery) Then
                If RemitType <> 0 Then
                    sCondition = " where type = " & CInt(RemitType)
                End If
                ' The where/and joining keeps the clause valid in all four cases: for type 2 and
                ' AcNo 1001 the condition becomes " where type = 2 and  accountcode = 1001".
                If AcNo <> 0 Then
                    If Trim(sCondition) = "" Then
                        sCondition = " where "
                    Else
                        sCondition = sCondition & " and "
                    End If
                    sCondition = sCondition & " accountcode = " & AcNo
                End If
                ' SQL Server limits the result with TOP 1. Oracle instead appends RowNum < 2 to
                ' the condition, so that branch repeats the where/and step to attach it even when
                ' no other filter exists.
                If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                    Str = "select top 1 " & dbHelper.GetFieldNames(TableName) & " from RemitParameters " & sCondition
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    Str = "select " & dbHelper.GetFieldNames(TableName) & " from RemitParameters "
                    If Trim(sCondition) = "" Then
                        sCondition = " where "
                    Else
                        sCondition = sCondition & " and "
                    End If
                    Str = Str & sCondition & " RowNum < 2"
                   
                End If
            Else
                Str = sQuery
            End If
            GetRecord = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True when at least one row with the same type and account code is found, and False
    ''' on an empty result.
    ''' </summary>
    Public Function CheckDuplicateRmParam(ByRef RemitType As EnumClass.RemittanceParam, ByVal AcNo As Double, ByVal lgBranchId As Integer) As Boolean
        Try
            Dim Str As String
            Dim rs As DataTable

            ' A branch id of 9999 checks RemitParameters with no branch filter; any other value
            ' checks RemitBrParameters for that branchcode.
            If lgBranchId <> 9999 Then
                Str = "select accountcode from remitbrparameters where type=" & _
                      CInt(RemitType) & " and accountcode=" & AcNo & " and branchcode=" & lgBranchId
            Else
                Str = "select accountcode from RemitParameters where type=" & CInt(RemitType) & " and accountcode=" & AcNo
            End If
            rs = OpenDataTable(Str, TableName, True)
            If rs.Rows.Count > 0 Then
                CheckDuplicateRmParam = True
            Else
                CheckDuplicateRmParam = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateRmParam", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes the pending row changes in dt through UpdateDataTable. No key numbers are assigned
    ''' here, so rows are saved exactly as the caller filled them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
	
    ''' <summary>
    ''' This function is added to provide list of Dd Bc Acc for transaction paying and collecting
    ''' </summary>
    ''' <param name="pRemitType">Type of Remit param which registers are to be accessed</param>
    ''' <returns>Datatable</returns>
    ''' <remarks></remarks>
    Public Function GetAcListForTransaction(ByVal pRemitType As EnumClass.RemittanceParam) As DataTable
        Try
            Dim Str As String
            Dim pNature As Short
            ' Maps the remittance type to a GLPL AccountNature: type 5 gives 8, type 1 gives 5,
            ' and types 2, 3 and 4 give 2. Any other type leaves pNature at 0.
            If pRemitType = 5 Then pNature = 8
            If pRemitType = 1 Then pNature = 5
            If (pRemitType = 4 Or pRemitType = 2 Or pRemitType = 3) Then pNature = 2
            ' The three-way join lists only accounts that both have that GLPL nature and are
            ' registered in RemitParameters under the same type. PANAmt is always returned as 0.
            Str = "Select A.Acno,A.Name,0 As PANAmt From Accounts A,GLPL G,RemitParameters R Where A.Acno = G.Acno And G.AccountNature = " & _
                  pNature & " And R.AccountCode = A.Acno And R.Type=" & CInt(pRemitType) & " Order By A.Acno"
            GetAcListForTransaction = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcListForTransaction", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Removes the type/account pair from both RemitParameters and RemitBrParameters in a single
    ''' ExecuteQuery call, passing 180 as its third argument. Returns True when ExecuteQuery returns
    ''' a non-zero value.
    ''' </summary>
    Public Function DeleteRemitParameters(ByRef RemitType As EnumClass.RemittanceParam, ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As Boolean
        Try
            Dim Str As String
            'Added to Provide Deletion Right to Branch.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' The Oracle text separates the two deletes with semicolons.
                Str = " Delete From RemitParameters Where Type = " & CInt(RemitType) & " And AccountCode = " & AcNo & _
                      "; Delete From RemitBrParameters Where Type = " & CInt(RemitType) & " And AccountCode = " & AcNo & ";"
                DeleteRemitParameters = ExecuteQuery(Str, True, 180) <> 0
            Else

                ' The SQL Server text places the two deletes back to back in one batch, with no
                ' separator.
                Str = " Delete From RemitParameters Where Type = " & CInt(RemitType) & " And AccountCode = " & AcNo & _
                                  " Delete From RemitBrParameters Where Type = " & CInt(RemitType) & " And AccountCode = " & AcNo
                DeleteRemitParameters = ExecuteQuery(Str, True, 180) <> 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRemitParameters", gModuleName, True)
        End Try
    End Function

    'Gets records from ScheduleTypeMst for RemitType
    Public Function GetRecordScheduletypeMst(ByVal RemitType As EnumClass.RemittanceParam, ByVal intCrDr As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        ' Lists schedule types whose instrumenttype equals RemitType, turning the four flag
        ' columns into 'Y' or 'N'. isnull treats a missing flag or instrumenttype as 0.
        Try
            Dim Str As String
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Str = "select Alphacode,Description," _
                       & "case OrgCr when 1 then 'Y' Else 'N' end as OrgCr," _
                       & "case ORGDR when 1 then 'Y' Else 'N' end as OrgDr," _
                       & "case RESPCR when 1 then 'Y' Else 'N' end as RespCr," _
                       & "case RespDr  when 1 then 'Y' Else 'N' end as RespDr" _
                       & " from ScheduleTypeMst where  isnull(instrumenttype,0)=" & CInt(RemitType)
                ' intCrDr 1 keeps types flagged on the orgcr or respcr column. Any other value
                ' keeps types flagged on orgdr or respdr.
                If intCrDr = 1 Then
                    Str = Str & " and (isnull(orgcr,0)=1 or isnull(respcr,0)=1)"
                Else
                    Str = Str & " and (isnull(orgdr,0)=1 or isnull(respdr,0)=1)"
                End If


            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

            End If
            GetRecordScheduletypeMst = OpenDataTable(Str, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordScheduletypeMst", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads ProtectionNoAtPrint from a type 5 parameter row, with null mapped to 0 in SQL by
    ''' isnull or nvl. When acNo is 0 or less, no account filter is added and the value comes from
    ''' whichever row the scalar read returns.
    ''' </summary>
    Public Function IsProtectionNoAtPrint(Optional ByVal acNo As Long = 0) As Byte
        Dim rs As Object
        Dim Str As String

        Try

            Str = ""
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                Str = "select isnull(ProtectionNoAtPrint,0) from RemitParameters where type=5 "
                If acNo > 0 Then
                    Str = Str & "and accountcode =" & acNo

                End If
                rs = ExecuteScalar(Str, True)
            Else
                Str = "select nvl(ProtectionNoAtPrint,0) from RemitParameters where type=5 "
                If acNo > 0 Then
                    Str = Str & "and accountcode =" & acNo
                End If
                rs = ExecuteScalar(Str, True)
            End If


            ' No matching row yields Nothing or DBNull, which is reported as 0. A stored value
            ' outside 0 to 255 makes CByte throw, and the Catch rethrows it through LANVOVEXError.
            If IsNothing(rs) OrElse IsDBNull(rs) Then
                Return 0
            Else
                Return CByte(rs)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsProtectionNoAtPrint", gModuleName, True)
        Finally

        End Try
    End Function
End Class
