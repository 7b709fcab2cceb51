' Maintains the CustomerDocument master. It looks records up by code, saves new ones with codes
' numbered on from the current maximum, soft-deletes by setting status 9, and lists non-deleted
' documents with their country description. GetReceive and GetReceiveForQuery filter the master by
' country, and GetReceive also filters by customer type, joining CustomerDocReceived to return
' only documents that customers have received and had authorised. CheckMinimumDocRequired scores a
' set of document codes by category, and getAllCustomerListforAc builds a comma-separated list of
' an account's customers. The comma-separated lists given to GetReceiveForQuery and
' CheckMinimumDocRequired are stripped by GetSafeIdList before they go into an IN clause.
Imports System.Web
Imports System.Text.RegularExpressions
Imports Solroza.Banking.CBS.Enums

Public Class dCustomerDocument
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerDocument"

    Private Const TableName As String = "CustomerDocument"

    ''' <summary>
    ''' When sQuery is supplied, its text runs as given in place of the lookup by code; it is passed
    ''' ByRef but never changed.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Int16, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim strQuery As String
            If IsNothing(sQuery) Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " where code = " & Code
            Else
                strQuery = CStr(sQuery)
            End If

            GetRecord = OpenDataTable(strQuery, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Dim dblautono As Double
            ' Added rows get consecutive codes starting at GetAutoNo; for example, if the highest
            ' code is 41, two new rows become 42 and 43. Modified rows keep their code.
            dblautono = GetAutoNo()
            For Each dr As DataRow In rs.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Code") = dblautono
                    dblautono = dblautono + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetAutoNo() As Integer
        Try
            Dim sQuery As String = ""
            Dim dt As DataTable
            dt = New DataTable
            ' A null-safe max plus one gives 1 when the table is empty; Val and CInt turn the
            ' single result cell into an Integer.
            sQuery = " select " & GetIsNullForSQL() & "(max(code),0)+1 as code from CustomerDocument"
            dt = OpenDataTable(sQuery, TableName)
            GetAutoNo = CInt(Val(dt.Rows(0).Item("code")))

        Catch exp As Exception
            Throw LANVOVEXError(exp, "AutoNo", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim sQuery As String

            ' The inner join on Country drops documents whose country code has no Country row, and
            ' status 9 rows are excluded (a null status counts as 0).
            sQuery = "select " & dbHelper.GetFieldNames(TableName, "c") & _
                    " ,co.descr   from CustomerDocument  c, Country co where c.country=co.code and " & GetIsNullForSQL() & "(c.status,0) <> 9"
            GetList = OpenDataTable(sQuery, TableName)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pcode As Integer) As Boolean

        Try
            Dim pobjSQLQueryToExecute As String

            ' Deleting only sets status to 9, and the list and receipt queries in this class
            ' filter that status out. The method returns True even when no row has that code.
            pobjSQLQueryToExecute = "update  CustomerDocument set status =  9" & _
                                " where  code =  " & pcode & " "

            ExecuteQuery(pobjSQLQueryToExecute)
            DeleteRecord = True

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function GetReceive(ByRef intListOpt As EnumClass.CustomerTypesEnum, ByVal pcountry As Integer, Optional ByVal pCustNo As Integer = 0) As DataTable
        Dim sStrCustType As String
        Dim sQuery As String
        Dim sStrSubQuery As String
        Try
            sStrSubQuery = ""
            ' A customer number above 0 limits the result to codes that customer has with
            ' ReceivedInd and Authorised both exactly 1, so nulls do not match.
            If pCustNo > 0 Then
                sStrSubQuery = " and Code in (select Code from CustomerDocReceived  where ReceivedInd=1 and Authorised=1 and CustId=" & pCustNo & ")"
            End If
            ' Each customer type selects one flag column that must equal 1, with the same country
            ' and status 9 filters in every case; intListOpt is ByRef but not changed.
            If intListOpt = EnumClass.CustomerTypesEnum.Individual Then
                sStrCustType = dbHelper.GetSelectQuery(TableName, "c") & _
                                " where  c.Individual = 1 and  c.Country = " & pcountry & "  and " & GetIsNullForSQL() & "(c.status,0) <>9  "
            ElseIf intListOpt = EnumClass.CustomerTypesEnum.NonResidentCitizen Then
                sStrCustType = dbHelper.GetSelectQuery(TableName, "c") & _
                                " where  c.NonResidentCitizen = 1 and  c.Country = " & pcountry & " and " & GetIsNullForSQL() & "(c.status,0) <>9 "
            ElseIf intListOpt = EnumClass.CustomerTypesEnum.BusinessHouse Then
                sStrCustType = dbHelper.GetSelectQuery(TableName, "c") & _
                                " where c.BusinessHouse = 1 and  c.Country = " & pcountry & "  and " & GetIsNullForSQL() & "(c.status,0) <>9 "
            ElseIf intListOpt = EnumClass.CustomerTypesEnum.Trust Then
                sStrCustType = dbHelper.GetSelectQuery(TableName, "c") & _
                                " where c.Trust = 1 and  c.Country = " & pcountry & "  and " & GetIsNullForSQL() & "(c.status,0) <>9 "
            ElseIf intListOpt = EnumClass.CustomerTypesEnum.HNI Then
                sStrCustType = dbHelper.GetSelectQuery(TableName, "c") & _
                                " where c.HighNetWorthIndividual = 1 and  c.Country = " & pcountry & " and " & GetIsNullForSQL() & "(c.status,0) <>9 "
            ElseIf intListOpt = EnumClass.CustomerTypesEnum.Society Then
                sStrCustType = dbHelper.GetSelectQuery(TableName, "c") & _
                                " where c.Society = 1 and  c.Country = " & pcountry & " and " & GetIsNullForSQL() & "(c.status,0) <>9 "
            End If

            sQuery = sStrCustType & sStrSubQuery

            GetReceive = OpenDataTable(sQuery, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetReceive", gModuleName)
        End Try
    End Function

#Region "New For Customer Docuemnt"

    ''' <summary>
    ''' Returns one row per authorised, received document per listed customer, with the customer's
    ''' name; intListOpt plays no part in the query.
    ''' </summary>
    Public Function GetReceiveForQuery(ByRef intListOpt As EnumClass.CustomerTypesEnum, ByVal pcountry As Integer, Optional ByVal pCustNo As String = "") As DataTable
        Dim sStrCustType As String
        Dim sQuery As String
        Dim sStrSubQuery As String
        Try
            sStrSubQuery = ""

            Dim sIdList As String = GetSafeIdList(pCustNo)
            ' A cleaned list with no digit becomes "IN (NULL)", which matches no row, so an empty
            ' customer list yields an empty table.
            If Not Regex.IsMatch(sIdList, "[0-9]") Then sIdList = "NULL"

            sStrCustType = " SELECT c.Code,c.DocumentName,c.Operator,c.Supervisor,c.CustDate,c.Individual,c.NonResidentCitizen,c.BusinessHouse,c.Trust,c.HighNetWorthIndividual,c.Status,c.Country,c.Society,c.DocumentCategory,c.CustomerTypeList,d.CustId,a.name " & _
                           "  FROM CustomerDocument c , CustomerDocReceived d ,customer a where a.code = d.custid and c.Country = " & pcountry & "  and " & GetIsNullForSQL() & "(c.status,0) <>9  and c.code =d.code and d.ReceivedInd=1 and d.Authorised=1 and d.CustId in (" & sIdList & ") "

            sQuery = sStrCustType & sStrSubQuery

            GetReceiveForQuery = OpenDataTable(sQuery, TableName)

        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetReceiveForQuery", gModuleName)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns 0, 1 or 2. One point is scored if any given code has category 1 or 3, and another if
    ''' any has category 2 or 3. For example, codes in categories 1 and 2 score 2, a single
    ''' category-3 code scores 2, and only category-1 codes score 1.
    ''' </summary>
    Public Function CheckMinimumDocRequired(ByVal code As String) As Int16
        Dim sQuery As String = ""

        Try
            code = GetSafeIdList(code)
            sQuery = "select  " & _
                    "((select case when count(*) > 0 then 1 else 0 end from CustomerDocument where code in (" & code & ") and documentcategory in (1,3)) " & _
                    " +   " & _
                    "(select case when count(*) > 0 then 1 else 0 end from CustomerDocument where code in (" & code & ") and  documentcategory in (2,3))) "

            CheckMinimumDocRequired = CShort(ExecuteScalar(sQuery))

        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckMinimumDocRequired", gModuleName)
        End Try
    End Function

    Public Function getAllCustomerListforAc(ByVal pAcno As Double) As String
        Dim sQuery As String = ""
        Dim dt As DataTable
        Dim strCustomerList As String = ""
        Try
            ' Lists joint holders and signatories of the account whose status is not 9; UNION ALL
            ' keeps duplicates, so a customer in both tables appears twice.
            sQuery = "select  custno from jointnames  where acno =" & pAcno & "  and status <>9 union all select  custno from signatories  where acno =" & pAcno & " and status <>9 "

            dt = OpenDataTable(sQuery)
            For Each dr As DataRow In dt.Rows
                ' The first number starts the list and later ones follow a comma; Val over CustNo
                ' & "" turns a null into 0. No rows give an empty string.
                If strCustomerList.ToString.Trim = "" Then
                    strCustomerList = Val(dr!CustNo & "")
                Else
                    strCustomerList = strCustomerList & "," & Val(dr!CustNo & "")
                End If

            Next

            Return strCustomerList

        Catch exp As Exception
            Throw LANVOVEXError(exp, "CheckMinimumDocRequired", gModuleName)
        Finally
            dt = Nothing
            sQuery = ""
        End Try
    End Function

    'Keeps only the characters of a comma separated list of numeric codes
    Private Shared Function GetSafeIdList(ByVal pList As String) As String
        ' Removes every character except digits, commas, dots, minus signs and whitespace; for
        ' example "12, 15a" becomes "12, 15". Appending "" turns Nothing into an empty string
        ' first.
        Return Regex.Replace(pList & "", "[^0-9,.\-\s]", "")
    End Function

End Class
