' Keeps the TrnDocuments rows that attach files to a daily transaction and moves them through
' entry and authorisation. InsertUpdateRecord gives new rows consecutive Auto numbers.
' GetDocumentListForAutho then finds authorised, live transactions that still have documents with
' Authorised=0 and Status<>9. PassRejectDocument sets Authorised=1 on the chosen documents and
' adds Status=9 when they are rejected. Every query is built as SQL text and run through the
' inherited OpenDataTable, UpdateDataTable or ExecuteQuery, and every failure is rethrown through
' LANVOVEXError with the method and module name.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Text

Public Class dTrnDocuments
    Inherits DataCommon

    Private Const TableName As String = "TrnDocuments"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnDocuments"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Dim rsOpen As New DataTable
        Dim sCriteria As String
        Try
            ' Selects every field of the row whose Auto matches; an unknown Auto yields an empty
            ' table rather than an error.
            sCriteria = "select " & dbHelper.GetFieldNames(TableName) & " From TrnDocuments where Auto = " & pAuto
            rsOpen = OpenDataTable(sCriteria, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rsOpen
    End Function

    ''' <summary>
    ''' Lists the documents of one daily transaction, identified by DailyAuto, date, and the code
    ''' compared with td.BranchCode. The left outer joins to users keep a document whose AuthoOpr is
    ''' still empty, with a null AuthoAlpha.
    ''' </summary>
    Public Function GetDocumentListForTrn(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, ByVal pTransactionCode As Integer, ByVal pIsForAutho As Boolean) As DataTable
        Dim sCriteria As String
        Try
            sCriteria = "select td.Auto,td.FileName,td.Description,td.EntryOpr,u1.AlphaCode as EnteryAlpha," & _
                        "td.EntryDate,td.AuthoOpr,u2.AlphaCode as AuthoAlpha,td.AuthoDate,td.Status,td.Authorised " & _
                        " From TrnDocuments td " & _
                        "left outer join users u1 on td.EntryOpr=u1.Code " & _
                        "left outer join users u2 on td.AuthoOpr=u2.code " & _
                        " where td.DailyAuto=" & pDailyAuto & " and td.TransactionDate='" & GetDateStringForSQL(CDate(pTrnDate), False) & "'" & _
                        " and td.BranchCode=" & pTransactionCode
            ' For authorisation only Authorised 0 or 2 are shown; otherwise rows with Authorised=1
            ' are shown too, unless their Status is 9, the value PassRejectDocument sets on
            ' rejection.
            If pIsForAutho Then
                sCriteria = sCriteria & " and (td.Authorised=0 or td.Authorised=2) "
            Else
                sCriteria = sCriteria & " and (td.Authorised=0 or td.Authorised=2 or (td.Authorised=1 and td.status<>9)) "
            End If
            Return OpenDataTable(sCriteria, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDocumentListForTrn", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Gives every added row a consecutive Auto before saving, while modified and deleted rows keep
    ''' theirs. If GetNextAutoNo returns 120 and there are three added rows, they get 120, 121 and
    ''' 122 in row order, and the caller sees them in dt.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bln As Boolean = False
        Dim lNextAuto As Long
        Dim dr As DataRow
        Try
            lNextAuto = 0
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    ' The next number is fetched once, and only when an added row exists, so a
                    ' save with no new rows makes no extra query.
                    If lNextAuto = 0 Then lNextAuto = GetNextAutoNo(TableName)
                    dr("Auto") = lNextAuto
                    lNextAuto += 1
                End If
            Next
            bln = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bln
    End Function


    ''' <summary>
    ''' Returns True when the delete touched at least one row; when none matched, the function ends
    ''' without assignment and returns the default False.
    ''' </summary>
    Public Function RemoveDocument(ByVal pAutoNo As Integer) As Boolean
        Dim sSQL As String
        Dim sRowsAffect As Short = 0
        Try
            sSQL = "Delete From TrnDocuments where Auto=" & pAutoNo
            sRowsAffect = CShort(ExecuteQuery(sSQL, True, 180))
            If sRowsAffect > 0 Then
                RemoveDocument = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveDocument", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns authorised, live daily transactions of one TransactionCode that still carry pending
    ''' documents. The doc subquery groups pending, unrejected TrnDocuments rows by DailyAuto,
    ''' BranchCode and TransactionDate, and its largest EntryOpr is joined to users for the opr
    ''' column.
    ''' </summary>
    Public Function GetDocumentListForAutho(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim rsOpen, rsMin As DataTable
        Dim sCriteria As String
        Try
            ' The earliest and latest dates of pending documents are taken over all branches; both
            ' are null when none exist.
            rsMin = OpenDataTable("Select Max(TransactionDate) as MaxTrnDate, Min(TransactionDate) as MinTrnDate " & _
                              "from TrnDocuments where Authorised=0 and Status<>9 and TransactionDate is not null ", "", True)

            sCriteria = "select a.acno,a.name,d.branchcode as bcode,d.auto as recno,d.trndate as tdate,d.particulars," & _
            "d.chequenumber, d.depositnumber,d.crdr,d.amount,d.currencycode as trncurrency,d.currencyamount, " & _
            "d.currencyrate,d.actype,a.basetype,a.currencycode as accurrency,d.tdbatchnumber,d.scrollid,d.transactioncode," & _
            "ua.alphacode opr " & _
            "from branchmaster b,accounts a,dailytransactions d, " & _
            "(select dailyauto,branchcode,transactiondate, COUNT(Auto) UnAuthoDoc, max(EntryOpr) EntryOpr " & _
              "       from TrnDocuments where Authorised=0 and Status<>9 group by dailyauto,branchcode,transactiondate) doc " & _
            " left outer join users ua on doc.EntryOpr = ua.code " & _
            " where a.acno=d.acno and a.actype=d.actype " & _
            " and d.authorised=1 and d.status=0 and (d.type<" & DailyTrnTypeEnum.LedgerTransfr & " or d.type is null)" & _
            " and d.Auto=doc.DailyAuto and d.TransactionCode=doc.BranchCode and d.TrnDate=doc.TransactionDate " & _
             " and d.TransactionCode=" & pBranchCode & " and d.branchcode=b.code"

            'get all document date(dtl table)
            If rsMin.Rows.Count > 0 AndAlso rsMin.Rows(0).IsNull("MinTrnDate") = False AndAlso rsMin.Rows(0).IsNull("MaxTrnDate") = False Then
                ' With no pending documents no span is added, but the inner join to the empty
                ' subquery then returns no rows anyway.
                sCriteria = sCriteria & " and d.TrnDate between '" & GetDateStringForSQL(CDate(rsMin.Rows(0).Item("MinTrnDate")), False) & _
                                        "' and '" & GetDateStringForSQL(CDate(rsMin.Rows(0).Item("MaxTrnDate")), False) & "' "
                ' If the earliest pending date is before pWorkingDate, the whole query so far,
                ' date span included, is repeated against MonthlyTrnView in place of
                ' dailytransactions and joined by UNION ALL.
                If CDate(rsMin.Rows(0).Item("MinTrnDate")) < pWorkingDate Then
                    sCriteria = sCriteria & " UNION ALL " & sCriteria.Replace("dailytransactions", "MonthlyTrnView")
                End If
            End If
            ' Placed after the UNION, so it sorts the combined result by the aliases tdate and
            ' recno.
            sCriteria = sCriteria & " order by tdate,recno"
            rsOpen = OpenDataTable(sCriteria, TableName, True)
            Return rsOpen
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDocumentListForAutho", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Pass and reject both set Authorised=1 with operator, working date, server time and node;
    ''' only rows still at Authorised=0 change, so repeating a call for the same list updates
    ''' nothing and returns False.
    ''' </summary>
    Public Function PassRejectDocument(ByVal pAutoNoList As String, ByVal pAuthoType As TransactionPassRejectEnum, _
                                  ByVal pSpr As Integer, ByVal pWorkingDate As Date, ByVal pAuthoNode As Integer) As Boolean
        Dim sStr As New StringBuilder
        Dim sRowsAffect As Integer
        Try
            sStr.Append("Update TrnDocuments Set Authorised=1,AuthoOpr=" & pSpr & ",AuthoDate='" & GetDateStringForSQL(pWorkingDate, False) & "'")
            If DBType = DataBaseTypeEnum.ORACLE Then
                sStr.Append(",AuthoTime=sysdate")
            Else
                sStr.Append(",AuthoTime=getdate()")
            End If
            sStr.Append(",AuthoNode=" & pAuthoNode)
            If pAuthoType = TransactionPassRejectEnum.Reject Then
                sStr.Append(",Status=9")
            End If
            sStr.Append(" where Authorised=0 and Auto In (" & ToAutoNoList(pAutoNoList) & ")")
            sRowsAffect = ExecuteQuery(sStr.ToString, True, 180)
            If sRowsAffect > 0 Then
                PassRejectDocument = True
                Exit Function
            End If
            PassRejectDocument = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassRejectDocument", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the comma-separated Auto list from parsed numbers before it goes into the IN
    ''' clause. NumberStyles.Integer allows surrounding spaces and a sign, so "12, 15" becomes
    ''' "12,15". An empty list, an empty part or non-numeric text throws, and the caller rethrows
    ''' that through LANVOVEXError.
    ''' </summary>
    Private Function ToAutoNoList(ByVal pAutoNoList As String) As String
        Dim sParts() As String = pAutoNoList.Split(","c)
        For i As Integer = 0 To sParts.Length - 1
            sParts(i) = Long.Parse(sParts(i), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", sParts)
    End Function


End Class
