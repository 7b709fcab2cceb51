''' <summary>
''' Reads and writes fixed maturity parameters keyed by account type and currency, and looks up
''' codes, names and the term deposit scheme kind in the AccountType table. Each method builds SQL
''' text, runs it through the inherited OpenDataTable, and rethrows any failure wrapped by
''' LANVOVEXError with the method name and this module name. A table returned by GetRecord can be
''' edited and passed to InsertUpdateRecord, which saves it through UpdateDataTable. The methods
''' keep no state between calls apart from the two constants.
''' </summary>
Public Class dFixedMaturityPara
    Inherits DataCommon

    Private Const TableName As String = "fixedMaturityPara"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dFixedMaturityPara"


    'To retrieve the AccountCode and its Description.
    Public Function GetAccountTypeCodeDescr(Optional ByVal CurrencyCode As String = "", Optional ByVal Condition As String = "") As DataTable
        Dim rs As New DataTable
        'CurrencyCode was converted into String.
        'Condition Added new.
        Dim strQuery As String = ""
        Try
            ' The "where 1 = 1" lets each optional filter be appended with a leading "and"
            ' whichever ones are present; with neither argument, every account type is returned.
            strQuery = "Select code,AlphaCode as Descr From AccountType where 1 = 1 "
            If CurrencyCode <> "" Then
                ' Single quotes are doubled so a code containing an apostrophe stays inside the
                ' SQL literal.
                strQuery = strQuery & " and currencyCode = '" & CurrencyCode.Replace("'", "''") & "'"
            End If

            ' Condition is appended exactly as given, so it must be a complete predicate without
            ' its own leading "and".
            If Condition <> "" Then strQuery = strQuery & " and " & Condition
            rs = OpenDataTable(strQuery, rs, "", True)
            GetAccountTypeCodeDescr = rs
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetAccountTypeCodeDescr", gModuleName, True)
        End Try
    End Function

    'To retrieve the AccountName.
    Public Function GetAccountTypeName(ByVal Code As Long) As String
        Dim strQuery As String = ""
        Dim rs As New DataTable
        Try
            ' A null AccountName comes back as an empty string, so the caller gets "" both for a
            ' missing code and for a code with no name.
            strQuery = "Select " & GetIsNullForSQL() & "(AccountName,'') as AccountName " & _
             " From AccountType where Code = " & Code & " "
            rs = OpenDataTable(strQuery, rs, "", True)
            If rs.Rows.Count <> 0 Then
                GetAccountTypeName = rs.Rows(0).Item("AccountName")
            Else
                GetAccountTypeName = ""
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetAccountTypeName", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function

    'To retrieve the Record for a particular AccountType & Currency.
    Public Function GetRecord(ByVal AcType As Long, _
                 ByVal CurrenyCode As String) As DataTable
        Dim strQuery As String
        Try
            strQuery = GetSelectQuery("FIXEDMATURITYPARA") & _
            " where AcType =" & AcType & " and Upper(CurrencyCode) = '" & CurrenyCode.ToString.ToUpper.Replace("'", "''") & "' "
            GetRecord = OpenDataTable(strQuery, TableName, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The Boolean result is whatever UpdateDataTable reports for the inserted or changed rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetTermDepoSchme(ByVal Code As Long) As String
        Dim strQuery As String = ""
        Dim rs As New DataTable
        Try
            ' Stored values 3, 2 and 1 map to the three labels; null becomes 0, and 0 or any other
            ' value has no branch, so Type is NULL and the result is "".
            strQuery = "Select (case " & GetIsNullForSQL() & _
            "(SchemeIsOfDoublingNature,0) when 3 then 'Tripling' when 2 then 'Doubling' when 1 then 'One And Half' end) as Type " & _
             " From AccountType where Code = " & Code & " "
            rs = OpenDataTable(strQuery, rs, "", True)
            If rs.Rows.Count <> 0 Then
                GetTermDepoSchme = rs.Rows(0).Item("Type").ToString.Trim
            Else
                GetTermDepoSchme = ""
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetTermDepoSchme", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function
End Class
