' Reads and saves utility master rows, each linking a utility service type to an account in
' Accounts. InsertUpdateRecord numbers new rows through GetNextCodeNo before saving. The list
' methods join UtilityMaster with Accounts, UtilServiceType and account types to build lists for
' transactions and payments. Those joined lists keep only accounts whose status is not 9 and whose
' Authorised flag is 0. GetChargesPLAcNo returns the charges account stored for one utility
' account, and errors are rethrown wrapped by basGen.LANVOVEXError.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dUtilityMaster
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dUtilityMaster"
    Protected Const TableName As String = "UtilityMaster"

    Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByRef pAcno As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sQueryString As String
            ' A caller-supplied sQuery replaces the whole statement, and pAcno is then ignored.
            If IsNothing(sQuery) Then
                sQueryString = "Select " & dbHelper.GetFieldNames(TableName) & " from " & TableName & " where acno = " & pAcno
            Else
                sQueryString = sQuery
            End If
            GetRecord = OpenDataTable(sQueryString, TableName, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim pCode As Long
            Dim pRow As DataRow
            ' GetNextCodeNo gives the first code, then each added row takes the next value; with a
            ' first code of 12 and three new rows they get 12, 13 and 14, while existing rows keep
            ' their Code.
            pCode = GetNextCodeNo(TableName)
            For Each pRow In rs.Rows
                If pRow.RowState = DataRowState.Added Then
                    pRow.Item("Code") = pCode
                    pCode = pCode + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    Public Function GetList(ByVal pServiceType As Short) As DataTable
        Try
            Dim sqlText As String

            ' Descr here is the account name rather than a service description, and the rows are
            ' sorted by it.
            sqlText = "Select A.Acno,A.Name as Descr, U.Code from UtilityMaster U, Accounts A where A.AcNo=U.AcNo And ServiceType = " & pServiceType & " order by Descr"
            Dim tmptbl As DataTable = OpenDataTable(sqlText, TableName, True)
            GetList = tmptbl

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListForTrn() As DataTable
        Dim lang As String
        Dim sQuery As String
        Try
            ' The current UI culture name selects the translated service description used below.
            lang = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            ' A null refno is returned as 0.
            sQuery = " Select ST.Code,ST.Descr,A.Acno,A.Name,UM.PRTFileName,a.CurrencyCode,Actp.alphacode, UM.ServiceType," & GetIsNullForSQL() & "(UM.refno,0) as refno "
            ' The derived table takes each EN-US service type row and left joins the row with the
            ' same code in the UI language; when no translation exists, the null substitution
            ' falls back to the English description.
            sQuery = sQuery & " From UtilityMaster UM,(select E.Code," & GetIsNullForSQL() & "(L.Descr,E.Descr) as Descr from UtilServiceType E left Outer Join UtilServiceType L on E.Code=L.Code and UPPER(L.LangId)='" & (lang & "").ToUpper.Replace("'", "''") & "' where UPPER(E.LangId)='EN-US') ST,Accounts A,accounttype actp "
            ' A null account status counts as 0, so such accounts are kept; status 9 accounts and
            ' accounts whose Authorised is not 0 are dropped.
            sQuery = sQuery & " Where A.acno = UM.acno And UM.acno = A.acno  and actp.code =a.actype and actp.currencycode =a.currencycode  And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And UM.ServiceType=ST.Code "
            sQuery = sQuery & " Order By A.Acno"
            GetListForTrn = OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForTrn", gModuleName, True)
        End Try
    End Function
    Public Function GetListForTrn(ByVal strCurrencyCode As String) As DataTable
        Dim sQuery As String
        Try
            sQuery = " Select ST.Code,ST.Descr,A.Acno,A.Name,UM.PRTFileName,a.CurrencyCode,Actp.alphacode,UM.ServiceType "
            sQuery = sQuery & " From UtilityMaster UM,UtilServiceType ST,Accounts A,GLPL GL,accounttype actp "
            ' Unlike the overload above, this one also requires a GLPL row with AccountNature 10,
            ' has no refno column, and shows the service description without language handling.
            sQuery = sQuery & " Where A.acno = UM.acno And GL.acno = A.acno And GL.AccountNature = " & 10 & " and actp.code =a.actype and actp.currencycode =a.currencycode And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 And UM.ServiceType=ST.Code"
            sQuery = sQuery & " And a.CurrencyCode=@p0 Order By A.Acno "
            ' The currency code is passed as parameter @p0 rather than embedded in the text;
            ' appending "" turns Nothing into an empty string.
            GetListForTrn = OpenParamTable(TableName, sQuery, strCurrencyCode & "")
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForTrn", gModuleName, True)
        End Try
    End Function
    Public Function GetListForGPRSPayment(ByVal pCurrenyCode As String, ByVal pServiceType As Short) As DataTable
        Try
            Dim sQuery As String
            ' UtilityName falls back to the account name when the master row has no description,
            ' and DISTINCT drops repeated rows.
            sQuery = " Select distinct ST.Code as ServiceCode,ST.Descr as ServiceName," & GetIsNullForSQL() & "(UM.Descr,A.Name) as UtilityName,UM.acno, a.CurrencyCode "
            sQuery = sQuery & " From UtilityMaster UM,UtilServiceType ST,Accounts A  Where A.acno = UM.acno And UM.ServiceType=ST.Code  And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0  "
            ' An empty currency skips the currency filter; otherwise both sides are upper-cased so
            ' the comparison ignores case.
            If Not pCurrenyCode = "" Then
                sQuery = sQuery & " and Upper(a.CurrencyCode)='" & pCurrenyCode.ToUpper.Replace("'", "''") & "' "
            End If
            ' A service type of 0 or below leaves the service filter out and lists every type.
            If pServiceType > 0 Then
                sQuery = sQuery & " and UM.ServiceType = " & pServiceType
            End If
            sQuery = sQuery & " Order By ST.Code "

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForGPRSPayment", gModuleName, True)
        End Try
    End Function
    Public Function GetChargesPLAcNo(ByVal pAcNo As Long) As Long
        Dim SqlText As String
        Try
            ' A null ChargesPLAcNo is returned as 0.
            SqlText = "Select " & GetIsNullForSQL() & "(ChargesPLAcNo,0) as ChargesPLAcNo from UtilityMaster where AcNo = " & pAcNo
            GetChargesPLAcNo = ExecuteScalar(SqlText, True)
        Catch excp As Exception
            Throw basGen.LANVOVEXError(excp, "GetChargesPLAcNo", gModuleName, True)
        Finally
            SqlText = ""
        End Try

    End Function

End Class
