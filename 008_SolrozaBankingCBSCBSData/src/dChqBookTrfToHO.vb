' Data access for the ChqBookTrfToHO table, whose rows are cheque books grouped by batchid and
' matched to stock rows by pages, series, start page and branch code. Batches with status 1 and
' authorised null show in GetRecordForAutho. After updateForPassReject passes them (authorised 1),
' they show in GetListForHoChqReceive until updateForPassRejectForHOReturn sets status 5 and
' RecAuthorised. A reject in either step sets status 9 and authorised 1, which removes the batch
' from both lists. Every method wraps any exception with LANVOVEXError and rethrows it.
Imports Solroza.Banking.Common

Public Class dChqBookTrfToHO
    Inherits DataCommon
#Region "Private Variables and Constants"
    Private Const TableName As String = "ChqBookTrfToHO"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChqBookTrfToHO"
#End Region

#Region "Constructors"

#End Region

#Region "Public Methods"
#Region "Function for sub-vouchers"
    ''' <summary>
    ''' sQuery is ByRef. When it is blank or whitespace, the default query by auto is built and
    ''' written back into the caller's variable. A non-blank query runs as given, and lgAuto is then
    ''' ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim() = "" Then
                sQuery = "Select * from ChqBookTrfToHO where auto=" & lgAuto
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
#End Region

#Region " Insert/Update Record "
    ''' <summary>
    ''' dt is ByRef and goes straight to UpdateDataTable, whose status is returned as is.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                For Each row As DataRow In dt.Rows
                    ' On Oracle every added row in dt takes a new Auto from the sequence before
                    ' saving. Other database types keep whatever Auto the rows already hold.
                    If row.RowState = DataRowState.Added Then
                        row("Auto") = GetNextSequenceValue("SEQ_ChqBookTrfToHO")
                    End If
                Next
            End If
            Dim status As Boolean = UpdateDataTable(dt, True)
            Return status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns stock rows in chequebookstocktrnbr for one branch and page count whose series
    ''' matches case-insensitively. Rows must have a currency, a status of 0 or null, and not be
    ''' loose books. pSeries is trimmed, uppercased and has its quotes doubled, so " ab'c" becomes
    ''' 'AB''C' in the SQL.
    ''' </summary>
    Public Function GetAvailableSeriesForIssue(ByVal lgBranchId As Integer, ByVal intPages As Short, ByVal pSeries As String, Optional ByVal chequeType As Short = -1) As DataTable
        Dim sbQuery As New System.Text.StringBuilder
        Dim sFieldValues As String = ""
        Try
            With sbQuery
                .Append(" select c.series,c.StartPage as StartPage,c.CurrencyCode,c.ChequeType " _
                 & " from chequebookstocktrnbr c Where c.currencycode is not null " _
                 & " and c.Pages = " & intPages _
                 & " and c.BranchCode = " & lgBranchId _
                 & " and upper(c.series) = '" & pSeries.Trim.ToUpper.Replace("'", "''") _
                 & "' and (c.Status = 0 or c.status is null) and (c.IsLooseCheqBook is Null Or c.IsLooseCheqBook=0)" & sFieldValues _
                      )
                ' The default of -1 means no type filter. A null chequetype counts as 0 through
                ' the function GetIsNullForSQL names, so chequeType 0 matches both 0 and null
                ' rows.
                If chequeType > -1 Then
                    sbQuery.Append(" and " & GetIsNullForSQL() & "(c.chequetype,0) = " & chequeType)

                End If
                ' The sort keeps all rows of one series together in start-page order, then by
                ' currency and type.
                sbQuery.Append(" order by c.series,c.startpage,c.currencycode,c.ChequeType ")
                Return OpenDataTable(.ToString, TableName, True)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableSeriesForIssue", gModuleName, True)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' With mAuthorised True, only authorised rows with status 1 in the batch are returned. With
    ''' False, every row of the batch is returned whatever its state. StartPageNo is aliased
    ''' StartPage, so callers see the same column name as GetAvailableSeriesForIssue returns.
    ''' </summary>
    Public Function GetListByBatchId(ByVal mBatchId As Integer, ByVal mAuthorised As Boolean) As DataTable
        Dim sbQuery As New System.Text.StringBuilder
        Dim sFieldValues As String = ""
        Try
            If mAuthorised = True Then
                sbQuery.Append(" select series,StartPageNo as StartPage,pages from ChqBookTrfToHO " _
               & " where authorised = 1 and status = 1 and batchid =" & mBatchId)
            Else
                sbQuery.Append(" select series,StartPageNo as StartPage,pages from ChqBookTrfToHO " _
          & " where batchid =" & mBatchId)
            End If
            Return OpenDataTable(sbQuery.ToString, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchId", gModuleName, True)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists one row per batch at the branch that is still at status 1 and not yet authorised.
    ''' min(pages) and min(series) pick a single value per batch, so a batch mixing series shows
    ''' only the smallest.
    ''' </summary>
    Public Function GetRecordForAutho(ByVal mBranchCode As Integer) As DataTable
        Dim sbQuery As New System.Text.StringBuilder
        Dim sFieldValues As String = ""
        Try
            sbQuery.Append(" select Batchid,min(pages) Pages ,min(series) Series from ChqBookTrfToHO" _
                & " where status = 1 and authorised is null" _
                  & " and branchcode = " & mBranchCode _
            & " group by batchid")
            Return OpenDataTable(sbQuery.ToString, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForAutho", gModuleName, True)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Pass first marks the whole batch authorised and records pSpr and pAuthonode. The second
    ''' statement then finds the branch stock rows through the batch's own rows and sets their
    ''' status to 9.
    ''' </summary>
    Public Function updateForPassReject(ByVal intPassRej As Enums.EnumClass.TransactionPassRejectEnum, ByVal pBatchid As Integer, ByVal pSpr As Integer, ByVal pAuthonode As Integer)
        Dim strSql As String
        Try
            If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                strSql = "update ChqBookTrfToHO set authorised =1 ,spr =" & pSpr & ",authonode = " & pAuthonode _
                       & " where batchid = " & pBatchid
                ExecuteQuery(strSql, True, 180)
                ' SQL Server uses an UPDATE with a FROM join. Oracle has no such form, so it
                ' matches the four key columns as a tuple against a subquery.
                Select Case DBType
                    Case Enums.EnumClass.DataBaseTypeEnum.SQLSERVER
                        strSql = "update chequebookstocktrnbr set status = 9 " _
                            & "from ChqBookTrfToHO c,chequebookstocktrnbr b " _
                            & "where c.pages = b.pages and c.series = b.series " _
                            & "and c.startpageno=b.startpage and c.branchcode =b.branchcode  " _
                            & "and c.batchid = " & pBatchid
                    Case Enums.EnumClass.DataBaseTypeEnum.Oracle
                        strSql = " update chequebookstocktrnbr set status = 9 " _
                                  & "  where (pages,series ,startpage ,branchcode) in  " _
                                  & " (select b.pages ,b.series ,b.startpage ,b.branchcode " _
                                  & " from ChqBookTrfToHO c,chequebookstocktrnbr b  " _
                                  & " where c.pages = b.pages and c.series = b.series " _
                                  & "and c.startpageno=b.startpage and c.branchcode =b.branchcode  " _
                                  & "and c.batchid = " & pBatchid & ") "
                End Select

                ExecuteQuery(strSql, True, 180)
            ElseIf intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                strSql = "update ChqBookTrfToHO set status = 9 ,authorised =1 ,spr =" & pSpr & ",authonode = " & pAuthonode _
                       & " where batchid = " & pBatchid
                ExecuteQuery(strSql, True, 180)
            End If

    Catch ex As Exception
            Throw LANVOVEXError(ex, "updateForPassReject", gModuleName, True)
        Finally
            If Not strSql Is Nothing Then
                strSql = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True once either branch finishes. Any other enum value leaves the default False.
    ''' </summary>
    Public Function updateForPassRejectForHOReturn(ByVal intPassRej As Enums.EnumClass.TransactionPassRejectEnum, ByVal pBatchid As Integer, ByVal pSpr As Integer, ByVal pAuthonode As Integer) As Boolean
        Dim strSql As String
        Try
            ' Pass sets status 5, so the batch drops out of GetListForHoChqReceive, and stores
            ' pSpr as Recby.
            If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                strSql = "update ChqBookTrfToHO set status = 5,RecAuthorised = 1,Recby =" & pSpr _
                       & " where batchid = " & pBatchid
                ExecuteQuery(strSql, True, 180)
                ' Matching head-office stock rows are reset to status 0, with branch, dispatch and
                ' receipt fields cleared. The match uses b.branchcode inside the same statement
                ' that nulls it. Oracle uses a tuple IN subquery; other types use UPDATE with
                ' FROM.
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    strSql = "update chequebookstocktrnho set Branchcode = null,dispatchdate=null,dispatchby=null,dispatchauthorised = 0,recdate =null,recby=null,recauthorised =0,status =0" _
                      & " where (pages,series,startpage,branchcode) in " _
                      & " (select c.pages,c.series,c.startpageno,c.branchcode from ChqBookTrfToHO c " _
                      & " where c.batchid = " & pBatchid & ") "
                Else
                    strSql = "update chequebookstocktrnho set Branchcode = null,dispatchdate=null,dispatchby=null,dispatchauthorised = 0,recdate =null,recby=null,recauthorised =0,status =0" _
                      & " from ChqBookTrfToHO c,chequebookstocktrnho b" _
                      & " where c.pages = b.pages and c.series = b.series " _
                      & "and c.startpageno=b.startpage and c.branchcode =b.branchcode  " _
                      & "and c.batchid =  " & pBatchid
                End If
                ExecuteQuery(strSql, True, 180)


                    updateForPassRejectForHOReturn = True

            ElseIf intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                strSql = "update ChqBookTrfToHO set status = 9 ,authorised =1 ,spr =" & pSpr & ",authonode = " & pAuthonode _
                      & " where batchid = " & pBatchid
                ExecuteQuery(strSql, True, 180)
                updateForPassRejectForHOReturn = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateForPassRejectForHOReturn", gModuleName, True)
        Finally
            If Not strSql Is Nothing Then
                strSql = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Lists authorised status-1 batches not yet received, meaning recBy null or 0 and
    ''' Recauthorised null. There is one row per branch, batch, pages and series, with StartNo the
    ''' smallest start page. For example, batch 7 with series A books of 50 pages starting at 1 and
    ''' 51 gives a single row with StartNo 1.
    ''' </summary>
    Public Function GetListForHoChqReceive() As DataTable
        Dim sbQuery As New System.Text.StringBuilder
        Dim sFieldValues As String = ""
        Try
            sbQuery.Append(" select Batchid,BranchCode,series,min(StartPageNo) as StartNo,pages from ChqBookTrfToHO " _
               & " where status = 1 and authorised = 1 and " & GetIsNullForSQL() & "(recBy,0)=0 and Recauthorised is null " _
               & " group by BranchCode,Batchid,pages,series ")
            Return OpenDataTable(sbQuery.ToString, TableName, True)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForHoChqReceive", gModuleName, True)
        Finally
            If Not sbQuery Is Nothing Then
                sbQuery = Nothing
            End If
        End Try
    End Function
#End Region

End Class
