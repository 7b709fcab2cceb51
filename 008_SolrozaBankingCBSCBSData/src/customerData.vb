' Builds SQL text and runs it through the inherited DataCommon helpers to read and save credit
' rate patterns, CTS transaction rows and CTS images, returning results as DataTables. Pattern
' lists can be narrowed to a customer's staff and senior-citizen flags, but only when the
' CrPatternCompWithCust bank parameter is above zero; the same ISNULL-style filter is then reused
' across several queries. Writes go through UpdateDataTable, and CTS transaction inserts first get
' consecutive Auto numbers. Every method catches any exception and rethrows it wrapped by
' LANVOVEXError with its own method label and the class module name.
Imports Solroza.Banking.CBS.Enums
Imports System.Text

Public Class dCreditRatePattern
    Inherits DataCommon

    ''' <summary>
    ''' Used both as the table in generated select queries and as the name given to the returned
    ''' DataTable.
    ''' </summary>
    Private Const TableName As String = "CreditRatePattern"
    ''' <summary>
    ''' Passed with each method's name to LANVOVEXError so a wrapped exception records where it came
    ''' from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCreditRatePattern"

    ''' <summary>
    ''' sQuery is ByRef, so the caller gets back the exact SQL that ran; a non-blank sQuery is run
    ''' as given, and the key arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByRef intPatternCd As Int16, ByVal vStartDate As Date, _
    Optional ByRef sQuery As String = "") As DataTable

        Try

            If sQuery.Trim = "" Then
                ' A Date compared to Nothing tests for its default value, and an Int16 compared to
                ' Nothing tests for 0, so this branch runs only when both keys are unset.
                If vStartDate = Nothing And intPatternCd = Nothing Then
                    ' The condition 1 = 2 matches no row, so the caller gets an empty table that
                    ' still carries the table's columns, ready for new rows.
                    sQuery = dbHelper.GetSelectQuery(TableName) & " where 1 = 2 "
                Else
                    ' Matches one pattern version by code and the exact starting date, with the
                    ' date formatted through GetDateStringForSQL.
                    sQuery = dbHelper.GetSelectQuery(TableName) & " where code=" & intPatternCd & " and startingdate='" & GetDateStringForSQL(vStartDate, False) & "'"
                End If
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetDescForPatternNo(ByRef intPatternCd As Int16, Optional ByRef sQuery As String = "") As DataTable

        Try

            ' DISTINCT with an upper-cased description collapses the dated versions of one pattern
            ' code into a single row per distinct description.
            If sQuery.Trim = "" Then sQuery = "Select distinct Code,UPPER(Description) Description from CreditRatePattern where code=" & intPatternCd

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDescForPatternNo", gModuleName, True)
        End Try

    End Function

    Public Function GetAllRecordForPatternNo(ByRef intPatternCd As Int16, Optional ByRef sQuery As String = "") As DataTable

        Try

            If sQuery.Trim = "" Then
                ' Returns every dated version of the pattern code, with no date filter.
                sQuery = dbHelper.GetSelectQuery(TableName) & " where code=" & intPatternCd
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllRecordForPatternNo", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            ' Saves the table's added, changed and deleted rows through the shared update helper
            ' and returns its result.
            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    Public Function GetRecordByConditional(ByVal intPatternCd As Int16, ByVal vEffectiveFrom As Date) As DataTable

        Dim sQuery As String

        Try

            ' Strictly greater than: a version ending exactly on vEffectiveFrom is left out, while
            ' versions ending later are kept.
            sQuery = dbHelper.GetSelectQuery(TableName) & " where code=" & intPatternCd & " and endingdate>'" & GetDateStringForSQL(vEffectiveFrom, False) & "'"
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByConditional", gModuleName, True)
        End Try

    End Function

    Public Function GetCreditPatternCompWithCust() As Int16

        Try

            ' A NULL parameter is read as 0; the same value gates the customer-based filtering in
            ' GetList and GetValidPatternListSavCurr.
            Return ExecuteScalar("select " & GetIsNullForSQL() & "(CrPatternCompWithCust,0) from bankparameters", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditPatternCompWithCust", gModuleName, True)
        End Try

    End Function
    Public Function GetListForCreditPattern(ByVal category As Int16) As DataTable

        Dim _sb As New System.Text.StringBuilder
        Dim sQuery As String

        Try
            _sb.Append(" where ")

            ' Cases 1 to 4 pick general, staff, senior-citizen, or staff-or-senior patterns; NULL
            ' flags count as 0 in every case.
            Select Case category
                Case 1 ' ALL CATEGORY
                    _sb.Append(" (" & GetIsNullForSQL() & "(Staff,0)=0 and " & GetIsNullForSQL() & "(seniorCitizen,0)=0) ")
                Case 2  'Staff=1
                    _sb.Append(" " & GetIsNullForSQL() & "(Staff,0)=1 ")
                Case 3 'Senior Citizen = 1 
                    _sb.Append(" " & GetIsNullForSQL() & "(SeniorCitizen,0)=1 ")
                Case 4 ' Both Senior Citizen and Staff
                    ' The third alternative is already covered by the first two, so this matches
                    ' any pattern where either flag is 1.
                    _sb.Append(" ((" & GetIsNullForSQL() & "(SeniorCitizen,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1 and " & GetIsNullForSQL() & "(seniorCitizen,0)=1)) ")
            End Select

            sQuery = "select code,description,startingdate,endingdate from CreditRatePattern" & _sb.ToString & " order by code"

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCreditPattern", gModuleName, True)
        End Try

    End Function

    Public Function GetList(Optional ByVal custId As Int64 = 0) As DataTable

        Dim _sb As New System.Text.StringBuilder
        Dim sQuery As String
        Dim _holdData As String
        Dim _senior As Int16
        Dim _stff As Int16

        Try

            Try
                ' Customer filtering happens only with a nonzero customer code and the bank
                ' parameter above zero; otherwise _sb stays empty and every pattern is listed.
                If custId <> 0 AndAlso ExecuteScalar("select " & GetIsNullForSQL() & "(CrPatternCompWithCust,0) from bankparameters", True) > 0 Then
                    _senior = 0 : _stff = 0 : _holdData = ""

                    ' Oracle joins strings with || and needs a length on varchar, while the other
                    ' branch uses +; both build text such as 1&0 meaning staff 1, senior 0.
                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        _holdData = ExecuteScalar("select cast(" & GetIsNullForSQL() & "(Staff,0) as varchar(100)) || '&' || cast(" & GetIsNullForSQL() & "(seniorCitizen,0) as varchar(100)) from customer where Code=" & custId, True)
                    Else
                        _holdData = ExecuteScalar("select cast(" & GetIsNullForSQL() & "(Staff,0) as varchar) + '&' + cast(" & GetIsNullForSQL() & "(seniorCitizen,0) as varchar) from customer where Code=" & custId, True)
                    End If

                    If Not IsDBNull(_holdData) AndAlso _holdData.Length <> 0 Then
                        ' The part before the ampersand is the staff flag and the part after it is
                        ' the senior flag; for 1&0 this gives _stff 1 and _senior 0, which selects
                        ' the Staff=1 filter.
                        _stff = Split(_holdData, "&")(0)
                        _senior = Split(_holdData, "&")(1)

                        _sb.Append(" Where ")

                        ' Each flag combination selects the matching set of patterns; a customer
                        ' with both flags gets any pattern marked staff or senior.
                        If _stff = 0 AndAlso _senior = 0 Then
                            _sb.Append(" (" & GetIsNullForSQL() & "(Staff,0)=0 and " & GetIsNullForSQL() & "(seniorCitizen,0)=0) ")
                        ElseIf _stff = 0 AndAlso _senior = 1 Then
                            _sb.Append(" " & GetIsNullForSQL() & "(SeniorCitizen,0)=1 ")
                        ElseIf _stff = 1 AndAlso _senior = 0 Then
                            _sb.Append(" " & GetIsNullForSQL() & "(Staff,0)=1 ")
                        ElseIf _stff = 1 AndAlso _senior = 1 Then
                            _sb.Append(" ((" & GetIsNullForSQL() & "(SeniorCitizen,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1 and " & GetIsNullForSQL() & "(seniorCitizen,0)=1)) ")
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Rethrows unchanged so the outer handler does the single LANVOVEXError wrap.
                Throw
            End Try

            sQuery = "select code,description,startingdate,endingdate from CreditRatePattern" & _sb.ToString & " order by code"

            Return OpenDataTable(sQuery, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try

    End Function

    Public Function GetValidPatternList(ByVal vrWorkingDate As Date) As DataTable

        Dim sQuery As String
        Try

            ' Keeps versions whose date range includes the working date, both ends inclusive: a
            ' version running from the 1st to the 31st matches a working date of the 31st.
            sQuery = dbHelper.GetSelectQuery(TableName) & " where endingdate>='" & GetDateStringForSQL(vrWorkingDate, False) & "' and startingdate <='" & GetDateStringForSQL(vrWorkingDate, False) & "'"
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", gModuleName, True)
        End Try

    End Function

    Public Function GetValidPatternListSavCurr(ByVal vrWorkingDate As Date, ByVal pSavCur As Integer, Optional ByVal custId As Int64 = 0, Optional ByVal IslamicBanking As Int64 = 0) As DataTable

        Dim sQuery As String = String.Empty
        Dim _holdData As String
        Dim _senior As Int16
        Dim _stff As Int16
        Dim _addWhr As String = ""

        Try

            Try
                ' Same customer lookup as GetList, but the condition is kept as an and-clause so
                ' it can be added after the date filter.
                If custId <> 0 AndAlso ExecuteScalar("select " & GetIsNullForSQL() & "(CrPatternCompWithCust,0) from bankparameters", True) > 0 Then
                    _senior = 0 : _stff = 0 : _holdData = ""

                    If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                        _holdData = ExecuteScalar("select cast(" & GetIsNullForSQL() & "(Staff,0) as varchar(100)) || '&' || cast(" & GetIsNullForSQL() & "(seniorCitizen,0) as varchar(100)) from customer where Code=" & custId, True)
                    Else
                        _holdData = ExecuteScalar("select cast(" & GetIsNullForSQL() & "(Staff,0) as varchar) + '&' + cast(" & GetIsNullForSQL() & "(seniorCitizen,0) as varchar) from customer where Code=" & custId, True)
                    End If

                    If Not IsDBNull(_holdData) AndAlso _holdData.Length <> 0 Then
                        _stff = Split(_holdData, "&")(0)
                        _senior = Split(_holdData, "&")(1)

                        If _stff = 0 AndAlso _senior = 0 Then
                            _addWhr = " and (" & GetIsNullForSQL() & "(Staff,0)=0 and " & GetIsNullForSQL() & "(seniorCitizen,0)=0) "
                        ElseIf _stff = 0 AndAlso _senior = 1 Then
                            _addWhr = " and " & GetIsNullForSQL() & "(SeniorCitizen,0)=1 "
                        ElseIf _stff = 1 AndAlso _senior = 0 Then
                            _addWhr = " and " & GetIsNullForSQL() & "(Staff,0)=1 "
                        ElseIf _stff = 1 AndAlso _senior = 1 Then
                            _addWhr = " and ((" & GetIsNullForSQL() & "(SeniorCitizen,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1) or (" & GetIsNullForSQL() & "(Staff,0)=1 and " & GetIsNullForSQL() & "(seniorCitizen,0)=1)) "
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw
            End Try


            ' Appended after any customer condition, so Islamic-banking filtering works with or
            ' without a customer.
            If IslamicBanking > 0 Then _addWhr = _addWhr + " and IslamicBanking=1 "

            ' A pSavCur of 1 requires the saving flag and 2 requires the currentt flag; any other
            ' value returns an empty table with the pattern columns.
            If pSavCur = 1 Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where endingdate>='" & GetDateStringForSQL(vrWorkingDate, False) & "' and startingdate <='" & GetDateStringForSQL(vrWorkingDate, False) & "' and saving = 1" & _addWhr
            ElseIf pSavCur = 2 Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where endingdate>='" & GetDateStringForSQL(vrWorkingDate, False) & "' and startingdate <='" & GetDateStringForSQL(vrWorkingDate, False) & "' and currentt = 1 " & _addWhr
            Else
                sQuery = dbHelper.GetSelectQuery(TableName) & " where 1 = 2 "
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", gModuleName, True)
        End Try

    End Function
    Public Function GetInterestIndicator(ByVal Pbasetype As Integer) As DataTable

        Dim _sb As New System.Text.StringBuilder
        Try
            ' Base types 2 and 3 get only indicators with IndicatorType 1; any other base type
            ' gets the full indicator list.
            If Pbasetype = 2 Or Pbasetype = 3 Then
                _sb.Append(dbHelper.GetSelectQuery("CreditInterestIndicator") & " where IndicatorType = 1  Order by code ")
            Else
                _sb.Append(dbHelper.GetSelectQuery("CreditInterestIndicator") & " Order by code ")
            End If
            Return OpenDataTable(_sb.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidPatternList", gModuleName, True)
        End Try
    End Function
    Public Function GetListOfAcForRateChange(ByVal pRateType As Integer, _
                                            ByVal pWorkingDate As Object, _
                                            ByVal pFromAcNo As Double, _
                                            ByVal pToAcno As Double, _
                                            ByVal pGeneral As Boolean, _
                                            ByVal pStaff As Boolean, _
                                            ByVal pSrCtzn As Boolean, _
                                            ByVal pStaff_Srctzn As Boolean, _
                                            ByVal pUseTOD As Boolean) As DataTable
        Dim objSb As New StringBuilder

        Try

            ' Each rate type builds its own complete statement; only one of the three blocks below
            ' matches a given pRateType.
            If pRateType = 0 Then
                'TermDeposit
                objSb.Append("select Alphacode,a.Acno,A.Name,0 as Limit,R.rate as Rate " & _
                                " from accounts a,Accountmaster m,accounttype t  " & _
                             " ,(select code," & GetIsNullForSQL() & "(Max(Rate1),0) as Rate from creditratepattern where '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' between startingdate and endingdate " & _
                             " group by code) R ,Customer C " & _
                             " where(a.acno = m.acno And a.actype = t.code And a.currencycode = t.currencycode) " & _
                             " and m.Crpattern = R.Code and a.acno between " & pFromAcNo & " and " & pToAcno)

                ' The first true flag decides the customer group, in the order general, staff,
                ' senior, staff-and-senior; each group requires an exact pair of flag values.
                If pGeneral Then
                    objSb.Append(" and a.CustomerNumber = c.code and " & GetIsNullForSQL() & "(staff,0) = 0 and " & GetIsNullForSQL() & "(Seniorcitizen,0) = 0 ")
                ElseIf pStaff Then
                    objSb.Append(" and a.CustomerNumber = c.code and " & GetIsNullForSQL() & "(staff,0) = 1 and " & GetIsNullForSQL() & "(Seniorcitizen,0) = 0 ")
                ElseIf pSrCtzn Then
                    objSb.Append(" and a.CustomerNumber = c.code and " & GetIsNullForSQL() & "(staff,0) = 0 and " & GetIsNullForSQL() & "(Seniorcitizen,0) = 1 ")
                ElseIf pStaff_Srctzn Then
                    objSb.Append(" and a.CustomerNumber = c.code and " & GetIsNullForSQL() & "(staff,0) = 1 and " & GetIsNullForSQL() & "(Seniorcitizen,0) = 1 ")
                End If
                objSb.Append("  order by a.acno ")
                'TermDeposit
            End If

            If pRateType = 1 Then
                'CashCredit
                objSb.Append("select Alphacode,a.Acno,Name,Limit,R.rate as Rate ")
                ' With pUseTOD the limit sums every active limit row; without it, rows with a
                ' nonzero TodAtInt are left out. Example: limits of 50000 and 20000, the second
                ' with TodAtInt 1, give 70000 or 50000.
                If pUseTOD Then
                    objSb.Append(" from accounts a,accounttype t,(select acno,sum(Amount) as Limit from limitaccount where status <> 9  " & _
                                 " group by Acno) l ")
                Else
                    objSb.Append(" from accounts a,accounttype t,(select acno,sum(Amount) as Limit from limitaccount where status <> 9 " & _
                                 " and " & GetIsNullForSQL() & "(TodAtInt,0) = 0 " & _
                                 " group by Acno) l ")
                End If
                ' Rate type 2 in intratemaster feeds cash credit; rows are limited to active
                ' accounts inside the account number range.
                objSb.Append(" ,(select AcNo,Max(Rate1) as Rate from intratemaster where ratetype = 2 and  " & _
                             " '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' between startingdate and endingdate group by Acno) R " & _
                             " where(a.acno = l.acno And a.actype = t.code And a.currencycode = t.currencycode) " & _
                             " and A.acno= R.acno " & _
                             " and a.status <> 9" & _
                             " and a.acno between " & pFromAcNo & " and " & pToAcno & _
                             " order by A.Acno")
                'CashCredit
            End If

            If pRateType = 2 Then
                'BillsPurchase
                objSb.Append("select Alphacode,a.Acno,Name,Limit,R.rate as Rate ")
                If pUseTOD Then
                    objSb.Append(" from accounts a,accounttype t,(select acno,sum(Amount) as Limit from limitaccount where status <> 9  " & _
                                 " group by Acno) l ")
                Else
                    objSb.Append(" from accounts a,accounttype t,(select acno,sum(Amount) as Limit from limitaccount where status <> 9 " & _
                                 " and " & GetIsNullForSQL() & "(TodAtInt,0) = 0 " & _
                                 " group by Acno) l ")
                End If

                ' Same shape as the cash-credit query, but it reads intratemaster rate type 3.
                objSb.Append(" ,(select AcNo,Max(Rate1) as Rate from intratemaster where ratetype = 3 and  " & _
                             " '" & GetDateStringForSQL(CDate(pWorkingDate), False) & "' between startingdate and endingdate group by Acno) R " & _
                             " where(a.acno = l.acno And a.actype = t.code And a.currencycode = t.currencycode) " & _
                             " and A.acno= R.acno " & _
                             " and a.status <> 9" & _
                             " and a.acno between " & pFromAcNo & " and " & pToAcno & _
                             " order by A.Acno")
                'BillsPurchase
            End If


            Return OpenDataTable(objSb.ToString(), TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAcForRateChange", gModuleName, True)
        End Try
    End Function
End Class

Public Class dCTSTransactions
    Inherits DataCommon

    Private Const TableName As String = "CTSTransactions"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCTSTransactions"

    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Dim sQuery As String

        Try

            sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto= " & pAutoNo

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            ' Holds the next Auto to hand out; it stays 0 until the first added row is met, so the
            ' next number is fetched at most once per call.
            Dim _auto As Integer
            For Each dr As DataRow In dt.Rows
                ' Only new rows get numbers; modified and deleted rows keep their existing Auto.
                ' Example: if the next number is 101, three added rows get 101, 102 and 103.
                If dr.RowState = DataRowState.Added Then
                    If _auto = 0 Then
                        _auto = GetNextAutoNo(TableName)
                    End If
                    dr("Auto") = _auto
                    _auto = _auto + 1
                End If
            Next
            ' Numbers are assigned before saving so every inserted row carries its Auto key.
            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    Public Function IsFileIdDuplicate(ByVal pFileId As Integer) As Boolean
        Try
            Dim _obj As Object = ExecuteScalar("select Count(*) from CTSTransactions Where FileId=" & pFileId, True)
            ' A NULL or zero count means the file id is unused; any positive count reports it as a
            ' duplicate.
            If IsDBNull(_obj) OrElse _obj = 0 Then Return False
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsFileIdDuplicate", gModuleName, True)
        End Try
    End Function

    Public Function GetLastRecord() As DataTable

        Try
            ' Oracle applies rownum before ORDER BY at the same level, so the ordering is done in
            ' a subquery and the first row is taken outside; other databases use TOP 1.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Highest FileId wins, and ties are broken by the highest SequenceId.
                Return OpenDataTable("Select * from (Select FileId,SequenceId,GeneratedFileName,GeneratedTime,Opr from CTSFilIdSequenceid order by FileId desc,SequenceId desc) where rownum<2", "CTSFilIdSequenceId", True)
            Else
                Return OpenDataTable("Select top 1 FileId,SequenceId,GeneratedFileName,GeneratedTime,Opr from CTSFilIdSequenceid order by FileId desc,SequenceId desc", "CTSFilIdSequenceId", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateCTSFilIdSequenceid(ByRef dt As DataTable) As Boolean
        Try
            ' Passes an explicit select over CTSFilIdSequenceid, a table that this class's
            ' TableName does not name.
            Return UpdateDataTable(dt, "Select FileId,SequenceId,GeneratedFileName,GeneratedTime,Opr from CTSFilIdSequenceid", False)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateCTSFilIdSequenceid", gModuleName, True)
        End Try
    End Function

    Public Function GetDetailsInwardReturnAscii(ByVal pChqNo As Integer, ByVal pAmount As Decimal, ByVal pChqDate As Date) As DataTable
        Dim objSb As New Text.StringBuilder
        Try
            ' Pairs inward clearing rows of ClgType 6 with credit-debit 2 and the return indicator
            ' set to CTS rows by amount, cheque date and cheque number, newest CTS row first,
            ' returning only the CTS columns.
            objSb.Append("select " & dbHelper.GetFieldNames("ctstransactions", "cts") & _
                         " from Clearingtransactions ct, ctstransactions cts " & _
                         " where ct.ClgType=6 and ct.crdr = 2 And ct.returnindicator = 1 And ct.amount = cts.amount " & _
                         " and ct.ChequeDate=cts.CLGDate AND ct.chequenumber=cts.ChequeNo" & _
                         " AND CT.chequenumber=" & pChqNo & " and ct.amount=" & pAmount & " and ct.ChequeDate='" & GetDateStringForSQL(pChqDate, False) & "' " & _
                         " order by cts.auto desc")
            Return OpenDataTable(objSb.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDetailsInwardReturnAscii", gModuleName, True)
        Finally
            ' Runs on success and failure alike, emptying the builder and dropping its reference.
            objSb.Length = 0 : objSb = Nothing
        End Try
    End Function
End Class

Public Class dCTSImages
    Inherits DataCommon

    Private Const TableName As String = "CTSImages"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCTSImages"

    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Dim sQuery As String

        Try

            ' Reads the image rows stored under one Auto number.
            sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto= " & pAutoNo

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            ' Unlike CTS transactions, no Auto is assigned here, so added rows must already carry
            ' it.
            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

End Class
