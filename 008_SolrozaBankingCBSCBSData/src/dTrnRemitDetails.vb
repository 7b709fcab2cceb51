' Reads and updates remittance instrument rows in TrnRemitDetails, which hold one record per draft
' or BC-coded instrument: alpha and number, favouring name, print, instrument and duplicate
' statuses, and drawee branch or constituent bank. Most queries join these rows to transaction
' rows on Auto, TrnDate, BranchCode and often AcNo, to pick up amounts, authorisation and status.
' Callers pass branch codes, dates, instrument keys and enum selectors, and each method adds WHERE
' clauses to one SQL string before returning the DataTable the query produces. Text inputs are
' upper-cased and single quotes doubled before they are embedded, while numbers and enum values
' are concatenated directly. The class keeps no state between calls beyond its constants, so the
' methods can be called in any order; InsertUpdateRecord and
' UpdateBranchAndAutoNoForInterBranchTrn are the methods that write.
Imports System
Imports System.text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Security
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
''' <summary>
''' Data access for TrnRemitDetails. Each method builds SQL text and runs it through OpenDataTable,
''' and every failure is rethrown wrapped by LANVOVEXError with the method name. Transaction rows
''' for the branch working date are read from DailyTransactions and other dates from month tables or
''' views, so most lookups pick the table by comparing with the working date.
''' </summary>
Public Class dTrnRemitDetails
    Inherits DataCommon

#Region "DataClass Specific Constant"

    ''' <summary>
    ''' Passed to every LANVOVEXError call so a wrapped exception names this class as its source.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnRemitDetails"
    ''' <summary>
    ''' Used both as the table passed to GetFieldNames and as the name of the DataTable that
    ''' OpenDataTable returns; some methods pass an empty name instead.
    ''' </summary>
    Protected Const TableName As String = "TrnRemitDetails"

#End Region

    ''' <summary>
    ''' Chooses the remittance target: OwnBranch works with RemBranchCode and BranchMaster names,
    ''' and OtherBank with RemConstituentBankCode, RemConstituentBranchCode and ConstituentBranch
    ''' names.
    ''' </summary>
    Public Enum BankSelectionEnum
        OwnBranch = 1
        OtherBank = 2
    End Enum

    ''' <summary>
    ''' Selects which of the two queries GetListForDDIssueRegisterPrinting builds: the issue
    ''' register for one draft account, or the reconciliation list for the whole branch.
    ''' </summary>
    Public Enum GenerateAsciiFile
        DDISSUEASCII = 1
        DDRECONASCII = 2
    End Enum

#Region "Constructor and Destructor"

    ''' <summary>
    ''' Nothing is set up beyond the DataCommon base, so an instance can be used as soon as it is
    ''' created.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

#End Region

#Region "Insert, Update, Delete, Select Functions"

    ''' <summary>
    ''' Returns the remittance row for a branch and Auto number. When TrnDate is a real date, the
    ''' row is confirmed against the transaction table for that date, and d.transactioncode is
    ''' matched with BranchID rather than r.BranchCode. An entry posted at another branch can
    ''' therefore still be found through the branch that made the transaction.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal TrnDate As Date, _
                                ByVal auto_Renamed As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSql As String
        Dim vAddTblAliasName As String
        Dim dtTemp As DataTable
        Dim dvTemp As DataView
        Dim mWorkingDate As Date

        Try
            ' The branch working date decides whether the transaction rows still sit in
            ' DailyTransactions or have moved to the month table named by GetTrnMonthTableName.
            mWorkingDate = GetWorkingDate(BranchID)

            If TrnDate = mWorkingDate Then
                vAddTblAliasName = "DailyTransactions "
            Else
                vAddTblAliasName = GetTrnMonthTableName(TrnDate, True)
            End If

            If IsNothing(sQuery) Then
                ' A Date parameter passed as Nothing arrives as Date.MinValue, so it takes this
                ' plain lookup by BranchCode and Auto with no date and no join. Rows from
                ' different dates that share the same Auto can all come back.
                If Not IsDate(TrnDate) OrElse TrnDate <= Date.MinValue Then
                    sSql = "Select " & GetFieldNames(TableName) & " From TrnRemitDetails" & _
                        " Where BranchCode = " & BranchID & " And Auto = " & auto_Renamed
                Else
                    ' DlyBranchCode carries the transaction row's own branch code out of the join,
                    ' so the filter after the query can tell apart remittance rows that match the
                    ' same transaction.
                    sSql = "Select r.*,d.branchcode as DlyBranchCode " & _
                                    " From TrnRemitDetails R " & _
                                    " ," & vAddTblAliasName & " d  Where" & _
                                    "  r.acno=d.acno and r.trndate =d.trndate and  r.auto =d.auto and  d.transactioncode= " & BranchID & _
                                    " And r.Trndate = '" & GetDateStringForSQL(TrnDate, False) & "' And r.Auto = " & auto_Renamed

                End If
            Else
                ' A caller-supplied query replaces the built one and is run unchanged; the
                ' DlyBranchCode handling below applies only if that query selects such a column.
                sSql = CType(sQuery, String)
            End If

            dtTemp = OpenDataTable(sSql, TableName, True)

            ' The column exists only after the joined query, so the plain branch-and-Auto path and
            ' most custom queries skip this block.
            If dtTemp.Columns.Contains("DlyBranchCode") = True Then
                ' With several matches, the rows whose BranchCode equals the transaction's branch
                ' code are kept. For example, rows with BranchCode 5 and 7 that both joined to a
                ' transaction of branch 5 reduce to the BranchCode 5 row. If no row passes the
                ' filter, every row is kept rather than returning an empty table.
                If dtTemp.Rows.Count > 1 Then
                    dvTemp = dtTemp.DefaultView
                    dvTemp.RowFilter = "branchcode=DlyBranchCode"
                    If dvTemp.Count > 0 Then
                        dtTemp = dvTemp.ToTable
                    End If
                    dvTemp = Nothing
                End If
                ' Dropping the helper column leaves only TrnRemitDetails columns, and
                ' AcceptChanges marks every row Unchanged before the table goes back to the
                ' caller.
                dtTemp.Columns.Remove("DlyBranchCode")
                dtTemp.AcceptChanges()
            End If


            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Writes the pending changes in rs through the base class's UpdateDataTable and returns its
    ''' Boolean result; a failure is rethrown like the read methods do.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean

        Try

            Return UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds remittance rows by instrument alpha and number for a branch and an issue date, keeping
    ''' only rows whose linked transaction belongs to that date. Passing a non-empty sQuery skips
    ''' all of this and runs that text instead.
    ''' </summary>
    Public Function fGetRecordOnDDNo(ByVal pBranchId As Integer, ByVal pDDAlpha As String, ByVal pDDNo As String, _
                                            ByVal pDDDate As Object, ByVal pRemitCancelType As EnumClass.RemittanceParam, _
                                            Optional ByVal sQuery As String = "") As DataTable
        Dim dtTemp As DataTable
        Dim sSQL As String
        Dim objBrMaster As dBranchMaster
        Dim dtBrmaster As DataTable
        Dim vAddTblAliasName As String
        Dim mWorkingDate As Object

        Try

            objBrMaster = New dBranchMaster()
            mWorkingDate = System.DBNull.Value

            ' If the branch has no master row, the draft date itself is used as the working date,
            ' so the comparison below selects DailyTransactions.
            dtBrmaster = objBrMaster.GetRecord(pBranchId, Nothing)
            If dtBrmaster Is Nothing OrElse dtBrmaster.Rows.Count <= 0 Then
                mWorkingDate = pDDDate
            Else
                mWorkingDate = dtBrmaster.Rows(0)("WorkingDate")
            End If

            ' CDate throws when pDDDate or the stored WorkingDate is not a date, and the error
            ' surfaces through the wrapper in the Catch block.
            If CDate(pDDDate) = CDate(mWorkingDate) Then
                vAddTblAliasName = "DailyTransactions "
            Else
                vAddTblAliasName = GetTrnMonthTableName(pDDDate, True)
            End If

            ' In Visual Basic a Nothing string compares equal to "", so an omitted or empty sQuery
            ' both lead to the built query.
            If IsNothing(sQuery) Or sQuery = "" Then
                ' The draft number is parsed as a Long with the invariant culture, so " 00123 "
                ' becomes 123 in the SQL. Text that is not a whole number throws before any query
                ' runs.
                sSQL = "Select a.*  From TrnRemitDetails a, " & vAddTblAliasName & " b" & _
                       " Where  a.InstrumentNumber = " & Long.Parse(pDDNo.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & _
                       " and b.transactioncode = " & pBranchId
                ' A missing or blank alpha matches rows whose InstrumentAlpha is null or empty,
                ' not rows of every alpha.
                If IsNothing(pDDAlpha) OrElse pDDAlpha.Trim.Length = 0 Then
                    sSQL = sSQL & " and (a.InstrumentAlpha IS NULL OR UPPER(a.InstrumentAlpha) = '') "
                Else
                    sSQL = sSQL & " and UPPER(a.InstrumentAlpha) = '" & pDDAlpha.ToUpper().Replace("'", "''") & "' "
                End If

                ' Any other cancel type adds no SubTrCode condition, so both DD and BC rows can be
                ' returned.
                If pRemitCancelType = EnumClass.RemittanceParam.RemitCanclType_BC Then
                    sSQL = sSQL & " and UPPER(a.subTrCode) = 'BC'"
                ElseIf pRemitCancelType = EnumClass.RemittanceParam.RemitCanclType_DD Then
                    sSQL = sSQL & " and UPPER(a.subTrCode) = 'DD'"
                End If

                ' AND binds tighter than OR, so a transaction matches either on trndate with no
                ' distinct value date, or on a valuedate that differs from trndate. A row posted
                ' on one day with a later value date is therefore found by searching the value
                ' date, not the posting date. Rows with CrDr at or above
                ' TransactionNatureEnum.Virtual are excluded.
                sSQL = sSQL & " and a.auto = b.auto " & _
                      " and ((b.trndate = '" & GetDateStringForSQL(pDDDate, False) & "' and (b.valuedate is null or b.valuedate = b.trndate)) " & _
                      " or (b.valuedate='" & GetDateStringForSQL(pDDDate, False) & "')" & _
                      " and  (b.valuedate is not null and b.valuedate<>b.trndate)) and a.trndate=b.trndate" & _
                      " and b.crdr < " & EnumClass.TransactionNatureEnum.Virtual
            Else
                sSQL = sQuery
            End If

            dtTemp = OpenDataTable(sSQL, TableName, True)

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetRecordOnDDNo", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Lists authorised, uncancelled draft or BC entries of the current day for one account whose
    ''' instruments are still open (status 0, null or Returned). It is used to select instruments
    ''' for printing, narrowed by bank selection, print status and an optional Auto range.
    ''' </summary>
    Public Function GetListForPrinting(ByVal iBranchId As Integer, ByVal vTrnDate As Object, ByVal SUBTRCODE As String, ByVal PrintStatus As EnumClass.PrintInstrumentEnum, ByVal BankSelection As BankSelectionEnum, ByVal lngRemBranchCode As Integer, ByVal pAcno As Double, Optional ByRef FromAutoNo As Object = Nothing, Optional ByRef ToAutoNo As Object = Nothing) As DataTable
        Dim sSql As String
        Dim lngFromAutoNo, lngToAutoNo As Integer
        Dim dtTemp As DataTable
        Dim BankName As String

        Try

            BankName = ""
            ' BankName becomes a correlated subquery returned as the BranchName column, so each
            ' row carries the drawee name from the table that matches the selection.
            If BankSelection = BankSelectionEnum.OwnBranch Then
                BankName = "(Select Name From BranchMaster BM Where BM.Code=T.RemBranchCode)"
            ElseIf BankSelection = BankSelectionEnum.OtherBank Then
                BankName = "(Select Name From ConstituentBranch CB Where CB.CBrCode=T.RemConstituentBranchCode And CB.CBCode=T.RemConstituentBankCode)"
            End If

            ' printdesc is returned as an empty text column. The drawee code column keeps its
            ' source name, RemBranchCode or RemConstituentBranchCode, depending on the bank
            ' selection. GLPL is joined so that AccountNature can be filtered below.
            sSql = "Select D.TrnDate,D.Auto,D.AcNo,T.Favouring,D.Amount,T.InstrumentAlpha" & _
                    ",T.InstrumentNumber,T.PrintStatus,'' as printdesc," & BankName & " as BranchName," & _
                    IIf(BankSelection = BankSelectionEnum.OwnBranch, "T.RemBranchCode", "T.RemConstituentBranchCode") & _
                    ",T.RemConstituentBankCode,D.BranchCode,D.TransactionCode " & _
                    "From DailyTransactions D,Trnremitdetails T,BranchMaster B,GLPL G " & _
                    " Where D.AcNo=G.AcNo and UPPER(T.SubTrCode)='" & SUBTRCODE.ToUpper().Replace("'", "''") & "' And D.transactioncode=" & iBranchId & " And B.Code=D.BranchCode And T.Acno=D.Acno And T.Acno=" & pAcno & " And T.Auto = D.Auto And T.BranchCode = D.BranchCode And D.TrnDate = T.TrnDate" & _
                    " And D.Authorised=1 And " & GetIsNullForSQL() & "(D.Status,0)=0 And (T.InstrumentStatus = 0 Or T.InstrumentStatus Is Null Or T.InstrumentStatus=" & EnumClass.BCPOStatusEnum.Returned & ")" & _
                    " And D.Crdr < " & EnumClass.TransactionNatureEnum.Virtual
            ' OwnBranch rows must have no constituent bank code (null or 0). A positive
            ' lngRemBranchCode then narrows to one drawee branch or bank, and 0 or less lists all
            ' of them.
            If BankSelection = BankSelectionEnum.OwnBranch Then
                sSql = sSql & " And (T.RemConstituentBankCode Is Null Or T.RemConstituentBankCode=0)"
                If lngRemBranchCode > 0 Then
                    sSql = sSql & " And T.RemBranchCode=" & lngRemBranchCode
                End If
            ElseIf BankSelection = BankSelectionEnum.OtherBank Then
                sSql = sSql & " And (T.RemConstituentBankCode Is Not Null And T.RemConstituentBankCode>0)"
                If lngRemBranchCode > 0 Then
                    sSql = sSql & " And T.RemConstituentBankCode=" & lngRemBranchCode
                End If
            End If
            ' Any other PrintStatus value adds no print condition, so printed and unprinted
            ' instruments are both listed.
            If PrintStatus = EnumClass.PrintInstrumentEnum.NotPrinted Then
                sSql = sSql & " And (T.PrintStatus=0 OR T.PrintStatus is null)"
            ElseIf PrintStatus = EnumClass.PrintInstrumentEnum.Printed Then
                sSql = sSql & " And " & GetIsNullForSQL() & "(PrintStatus,0)=1"
            End If
            'add extra condition for DD payment detail not pending
            If SUBTRCODE.Trim = "DD" Then
                sSql = sSql & " And " & GetIsNullForSQL() & "(T.InstrDetPending,0)=0 "
                sSql = sSql & " and G.AccountNature=" & EnumClass.AccountNatureEnum.DemandDraft
            ElseIf SUBTRCODE.Trim = "BC" Then
                sSql = sSql & " And " & GetIsNullForSQL() & "(T.InstrDetPending,0)=0 "
                sSql = sSql & " and G.AccountNature=" & EnumClass.AccountNatureEnum.PayOrder
            End If
            ' Under the RBI_CBS bank nature, entries with CrDr 1 stay in the list only when their
            ' denominationflag is non-zero.
            If getBankNature() = BankNatureEnum.RBI_CBS Then
                sSql = sSql & " and (crdr <> 1 or (crdr = 1 and d.denominationflag <> 0)) "
            End If
            ' One bound alone produces a single-Auto range: FromAutoNo 15 with no ToAutoNo gives
            ' "Between 15 and 15", and ToAutoNo 20 alone gives "Between 20 and 20". The Object
            ' values are converted implicitly to Integer, so a non-numeric value throws.
            If Not IsNothing(FromAutoNo) Then
                lngFromAutoNo = FromAutoNo
                If Not IsNothing(ToAutoNo) Then
                    lngToAutoNo = ToAutoNo
                Else
                    lngToAutoNo = FromAutoNo
                End If
                sSql = sSql & " And D.Auto Between " & lngFromAutoNo & " and " & lngToAutoNo
            ElseIf Not IsNothing(ToAutoNo) Then
                lngToAutoNo = ToAutoNo
                lngFromAutoNo = lngToAutoNo
                sSql = sSql & " And D.Auto Between " & lngFromAutoNo & " and " & lngToAutoNo
            End If
            sSql = sSql & " Order By D.Auto"

            dtTemp = OpenDataTable(sSql, TableName, True)
            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPrinting", gModuleName, True)
        End Try

    End Function

#Region "DDAsciiGeneration"

    ''' <summary>
    ''' Looks up a draft by number in both DailyTransactions and monthlytransactions, returning
    ''' issuing and drawee names and the instrument and duplicate statuses. Optional alpha, issue
    ''' branch, issue date, amount and paying branch narrow the search. Only uncancelled
    ''' transactions (Status null or 0) of accounts present in Accounts are returned.
    ''' </summary>
    Public Function GetDDQryDetails(ByVal pDDNo As Integer, Optional ByVal pDDAlpha As String = "", _
                  Optional ByVal pIssueBr As Integer = 0, Optional ByVal pIssueDate As Object = Nothing, _
                      Optional ByVal pAmt As Decimal = 0, Optional ByVal pPayingBr As Integer = 0) As DataTable

        Try
            Dim strSql As String
            Dim dtTmp As DataTable
            strSql = " select a.acno,f.branchcode, " & _
                     " (select name from branchmaster where code =f.branchcode) as IssueBranch, " & _
                     " a.trndate,f.instrumentalpha,f.instrumentnumber,a.amount, " & _
                     " f.rembranchcode,f.remconstituentbankcode, " & _
                     " case when f.isforconstituentbank=1 then (select name from constituentbank where bankcode = f.remconstituentbankcode) " & _
                     " else (select name from branchmaster where code =f.rembranchcode) end as DraweeBranch, " & _
                     " f.favouring , f.instrumentstatus, f.dupinstrumentstatus " & _
                     " from dailytransactions a,accounts d,TrnRemitDetails f " & _
                     " Where a.Acno = d.Acno And a.BranchCode = f.BranchCode And a.TrnDate = f.TrnDate And a.Auto = f.Auto and a.acno = f.acno " & _
                     " and " & GetIsNullForSQL() & "(a.status,0) =0 and UPPER(f.subtrcode) ='DD' and f.instrumentnumber = " & pDDNo

            ' pPayingBr is an Integer, so the DBNull and Nothing tests never skip the filter; in
            ' effect, 0 means any paying branch.
            If Not IsDBNull(pPayingBr) Then
                If Not IsNothing(pPayingBr) Then
                    If pPayingBr <> 0 Then
                        strSql = strSql & " and f.rembranchcode = " & pPayingBr
                    End If
                End If
            End If

            ' The issue date is an Object, so Nothing, DBNull or a value IsDate rejects all leave
            ' the date unfiltered.
            If Not IsDBNull(pIssueDate) Then
                If Not IsNothing(pIssueDate) Then
                    If IsDate(pIssueDate) Then
                        strSql = strSql & " and a.trndate = '" & GetDateStringForSQL(pIssueDate, False) & "' "
                    End If
                End If
            End If

            If Not IsDBNull(pDDAlpha) Then
                If Not IsNothing(pDDAlpha) Then
                    If pDDAlpha <> "" Then
                        strSql = strSql & " and UPPER(f.instrumentalpha) = '" & pDDAlpha.ToUpper.Replace("'", "''") & "' "
                    End If
                End If
            End If

            If Not IsDBNull(pAmt) Then
                If Not IsNothing(pAmt) Then
                    If pAmt <> 0 Then
                        ' The amount must match exactly; 0 means any amount.
                        strSql = strSql & " and  a.amount = " & pAmt
                    End If
                End If
            End If

            If Not IsDBNull(pIssueBr) Then
                If Not IsNothing(pIssueBr) Then
                    If pIssueBr <> 0 Then
                        strSql = strSql & " and f.branchcode = " & pIssueBr
                    End If
                End If
            End If

            ' The second half repeats the same conditions against monthlytransactions, so both
            ' sides of the UNION are filtered alike. Any change to one block of filters must be
            ' made to the other as well.
            Dim strSql1 As String
            strSql1 = " select a.acno,f.branchcode, " & _
                      " (select name from branchmaster where code =f.branchcode) as IssueBranch, " & _
                      " a.trndate,f.instrumentalpha,f.instrumentnumber,a.amount, " & _
                      " f.rembranchcode,f.remconstituentbankcode, " & _
                      " case when f.isforconstituentbank=1 then (select name from constituentbank where bankcode = f.remconstituentbankcode) " & _
                      " else (select name from branchmaster where code =f.rembranchcode) end as DraweeBranch, " & _
                      " f.favouring , f.instrumentstatus, f.dupinstrumentstatus " & _
                      " from monthlytransactions a,accounts d,TrnRemitDetails f " & _
                      " Where a.Acno = d.Acno And a.BranchCode = f.BranchCode And a.TrnDate = f.TrnDate " & _
                      " And a.Auto = f.Auto and a.acno = f.acno " & _
                      " and " & GetIsNullForSQL() & "(a.status,0) =0 and UPPER(f.subtrcode) ='DD' " & _
                      " and f.instrumentnumber = " & pDDNo


            If Not IsDBNull(pPayingBr) Then
                If Not IsNothing(pPayingBr) Then
                    If pPayingBr <> 0 Then
                        strSql1 = strSql1 & " and f.rembranchcode = " & pPayingBr
                    End If
                End If
            End If

            If Not IsDBNull(pIssueDate) Then
                If Not IsNothing(pIssueDate) Then
                    If IsDate(pIssueDate) Then
                        strSql1 = strSql1 & " and a.trndate = '" & GetDateStringForSQL(pIssueDate, False) & "' "
                    End If
                End If
            End If

            If Not IsDBNull(pDDAlpha) Then
                If Not IsNothing(pDDAlpha) Then
                    If pDDAlpha <> "" Then
                        strSql1 = strSql1 & " and UPPER(f.instrumentalpha) = '" & pDDAlpha.ToUpper.Replace("'", "''") & "' "
                    End If
                End If
            End If

            If Not IsDBNull(pAmt) Then
                If Not IsNothing(pAmt) Then
                    If pAmt <> 0 Then
                        strSql1 = strSql1 & " and  a.amount = " & pAmt
                    End If
                End If
            End If


            If Not IsDBNull(pIssueBr) Then
                If Not IsNothing(pIssueBr) Then
                    If pIssueBr <> 0 Then
                        strSql1 = strSql1 & " and f.branchcode = " & pIssueBr
                    End If
                End If
            End If
            ' UNION drops duplicate rows, so a draft whose transaction appears in both tables is
            ' listed once.
            strSql = strSql & " Union " & strSql1


            dtTmp = OpenDataTable(strSql, TableName, True)
            Return dtTmp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDQryDetails", gModuleName, True)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Lists draft or BC remittance rows of one branch and issue date whose DailyTransactions entry
    ''' has Authorised = 0. The result is narrowed by advice status, account, a drawee branch range
    ''' and an amount range, then sorted by drawee branch. The join uses Auto and BranchCode only;
    ''' the date is applied to the remittance side.
    ''' </summary>
    Public Function GetListForDDAdvicePrinting(ByVal iBranchId As Integer, _
                                                ByVal vTrnDate As Object, _
                                                ByVal dblDDAcNo As Double, _
                                                ByVal SUBTRCODE As String, _
                                                ByRef AdviceType As BCPOStatusEnum, _
                                                ByVal stBranchId As Integer, _
                                                ByVal EndBranchId As Integer, _
                                                ByVal StDDAmt As Double, _
                                                ByVal EndDDAmt As Double) As DataTable
        Dim sSql As String

        Try

            sSql = " select *  from TrnRemitDetails t , DailyTransactions d where t.BranchCode=" & iBranchId & " and t.TrnDate='" & GetDateStringForSQL(vTrnDate, False) & "' and UPPER(t.SubTrCode)='" & SUBTRCODE.ToUpper().Replace("'", "''") & "'  and d.Auto = t.Auto and d.Authorised = 0 and d.BranchCode = t.Branchcode"

            ' The Pending status also matches rows whose InstrumentStatus was never set (null).
            If AdviceType = EnumClass.BCPOStatusEnum.Pending Then
                sSql = sSql & " and (t.InstrumentStatus= " & AdviceType & " or t.InstrumentStatus is Null)"
            Else
                sSql = sSql & " and t.InstrumentStatus= " & AdviceType
            End If

            If dblDDAcNo > 0 Then
                sSql = sSql & " and t.AcNo = " & dblDDAcNo
            End If

            ' Each bound applies on its own and is inclusive: stBranchId 10 with EndBranchId 0
            ' gives RemBranchCode >= 10, and 0 for both lists every drawee branch.
            If stBranchId > 0 Then
                sSql = sSql & " and t.RemBranchCode >= " & stBranchId
            End If
            If EndBranchId > 0 Then
                sSql = sSql & " and t.RemBranchCode <= " & EndBranchId
            End If


            ' The amount bounds follow the same rule as the branch bounds: inclusive, and skipped
            ' when 0 or negative.
            If StDDAmt > 0 Then
                sSql = sSql & " and d.Amount >= " & StDDAmt
            End If
            If EndDDAmt > 0 Then
                sSql = sSql & " and d.Amount <= " & EndDDAmt
            End If

            sSql = sSql & " order by t.RemBranchCode "

            Dim dtTemp As DataTable

            dtTemp = OpenDataTable(sSql, TableName, True)

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDAdvicePrinting", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Builds either the issue register or the reconciliation list from the remittance rows and the
    ''' union of DailyTransactions (Authorised 0) and monthlyTransactions. Both paths share the
    ''' advice-status, date-range and bank filters. Both also join branchmaster on RemBranchCode, so
    ''' a row needs a valid RemBranchCode even when OtherBank is selected.
    ''' </summary>
    Public Function GetListForDDIssueRegisterPrinting(ByVal mFormtype As GenerateAsciiFile, ByVal iBranchId As Integer, ByVal dblDDAcNo As Double, ByVal SUBTRCODE As String, ByRef AdviceType As BCPOStatusEnum, ByVal vStartDate As Object, _
            ByVal vEndDate As Object, ByRef BankSelection As BankSelectionEnum, ByVal lngRemBranchCode As Integer) As DataTable
        Dim sSql As String

        Try

            sSql = ""
            ' Issue register: entries of account dblDDAcNo from DailyTransactions (Authorised 0)
            ' and monthlyTransactions, with UNION removing repeats. They are joined to remit rows
            ' on Auto and TrnDate. The drawee name comes from BranchMaster through RemBranchCode, so rows
            ' without a matching RemBranchCode drop out.
            If mFormtype = GenerateAsciiFile.DDISSUEASCII Then
                sSql = "select t.trndate ,t.InstrumentNumber,b.Amount , t.Favouring, d.name as BrName from TrnRemitDetails t , branchmaster d , (select auto, trndate , Amount  From DailyTransactions  Where BranchCode = " & iBranchId & " and Authorised=0  and AcNo=" & dblDDAcNo & " Union  select auto, trndate , Amount  From monthlyTransactions  Where BranchCode = " & iBranchId & " and AcNo=" & dblDDAcNo & " ) b  where UPPER(t.Subtrcode)='" & SUBTRCODE.ToUpper().Replace("'", "''") & "' and t.Auto =b.Auto and t.trndate =b.trndate and t.rembranchCode=d.Code"

                ' As in the advice list, Pending also accepts a null InstrumentStatus.
                If AdviceType = EnumClass.BCPOStatusEnum.Pending Then
                    sSql = sSql & " and (t.InstrumentStatus= " & AdviceType & " or t.InstrumentStatus is Null)"
                Else
                    sSql = sSql & " and t.InstrumentStatus= " & AdviceType
                End If

                ' A start or end date that is Nothing, DBNull or blank text leaves that side of
                ' the range open; both bounds are inclusive.
                If Not vStartDate Is Nothing AndAlso Not IsDBNull(vStartDate) AndAlso Trim(vStartDate & "") <> "" Then
                    sSql = sSql & " and t.trnDate >='" & GetDateStringForSQL(vStartDate, False) & "'"
                End If
                If Not vEndDate Is Nothing AndAlso Not IsDBNull(vEndDate) AndAlso Trim(vEndDate & "") <> "" Then
                    sSql = sSql & " and  t.trnDate <='" & GetDateStringForSQL(vEndDate, False) & "'"
                End If
                ' Here OwnBranch does not test RemConstituentBankCode for null, unlike
                ' GetListForPrinting. A code of 0 or less adds no drawee filter under either
                ' selection.
                If BankSelection = BankSelectionEnum.OwnBranch Then
                    If lngRemBranchCode > 0 Then
                        sSql = sSql & " and RemBranchCode = " & lngRemBranchCode
                    End If
                ElseIf BankSelection = BankSelectionEnum.OtherBank Then
                    If lngRemBranchCode > 0 Then
                        sSql = sSql & " and RemConstituentBankCode = " & lngRemBranchCode
                    End If
                End If
                sSql = sSql & " order by t.Auto "

            ElseIf mFormtype = GenerateAsciiFile.DDRECONASCII Then
                ' The reconciliation list is not limited to dblDDAcNo and also returns CrDr,
                ' operator, supervisor and BCRemarks. The status column comes from an IsNull
                ' expression and has no alias, so callers must read it by position.
                sSql = " select t.Branchcode,t.trndate,b.CrDr ,"

                If BankSelection = BankSelectionEnum.OwnBranch Then
                    sSql = sSql & " t.RemBranchCode "
                ElseIf BankSelection = BankSelectionEnum.OtherBank Then
                    sSql = sSql & " t.RemConstituentBranchCode"
                End If
                sSql = sSql & "," & GetIsNullForSQL() & "(t.InstrumentStatus,0),t.SubTrCode, t.InstrumentNumber,b.Amount , b.Operator,b.Supervisor,t.BCRemarks" & _
                " from TrnRemitDetails t , branchmaster d , (select auto, trndate , Amount ,CrDr,Operator,Supervisor From DailyTransactions  Where BranchCode = " & iBranchId & " and Authorised=0  Union  select auto, trndate , Amount ,CrDr,Operator,Supervisor From monthlyTransactions  Where BranchCode = " & iBranchId & " ) b  where UPPER(t.Subtrcode)='" & SUBTRCODE.ToUpper().Replace("'", "''") & "' and t.Auto =b.Auto and t.trndate =b.trndate and t.rembranchCode=d.Code"

                If AdviceType = EnumClass.BCPOStatusEnum.Pending Then
                    sSql = sSql & " and (t.InstrumentStatus= " & AdviceType & " or t.InstrumentStatus is Null)"
                Else
                    sSql = sSql & " and t.InstrumentStatus= " & AdviceType
                End If

                ' Trim turns Nothing into "", so a Nothing date is skipped here as well as DBNull
                ' or blank text. This list has no ORDER BY, so row order is left to the database.
                If Not (IsDBNull(vStartDate) OrElse Trim(vStartDate) = "") Then
                    sSql = sSql & " and t.trnDate >='" & GetDateStringForSQL(vStartDate, False) & "'"
                End If
                If Not (IsDBNull(vEndDate) OrElse Trim(vEndDate) = "") Then
                    sSql = sSql & " and  t.trnDate <='" & GetDateStringForSQL(vEndDate, False) & "'"
                End If
                If BankSelection = BankSelectionEnum.OwnBranch Then
                    If lngRemBranchCode > 0 Then
                        sSql = sSql & " and RemBranchCode = " & lngRemBranchCode
                    End If
                ElseIf BankSelection = BankSelectionEnum.OtherBank Then
                    If lngRemBranchCode > 0 Then
                        sSql = sSql & " and RemConstituentBankCode = " & lngRemBranchCode
                    End If
                End If
            End If

            Dim dtTemp As DataTable

            dtTemp = OpenDataTable(sSql, TableName, True)

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDIssueRegisterPrinting", gModuleName, True)
        End Try

    End Function

    ' Returns the issue-register list of GetListForDDIssueRegisterPrinting; how the AUCB ASCII
    ' list differs from it is not known. mWorkingDate is not used.
    Public Function GetListForDDAsciiAUCB(ByVal mFormtype As GenerateAsciiFile, ByVal iBranchId As Integer, ByVal dblDDAcNo As Double, ByVal SUBTRCODE As String, ByRef AdviceType As BCPOStatusEnum, ByVal vStartDate As Object, _
            ByVal vEndDate As Object, ByRef BankSelection As BankSelectionEnum, ByVal lngRemBranchCode As Integer, ByVal mWorkingDate As Object) As DataTable
        Try
            Return GetListForDDIssueRegisterPrinting(mFormtype, iBranchId, dblDDAcNo, SUBTRCODE, AdviceType, vStartDate, vEndDate, BankSelection, lngRemBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDAsciiAUCB", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' vMin_Max 1 selects MIN and any other value selects MAX; for example, 2 returns the highest
    ''' instrument number issued under the alpha for this account and branch. The IsNull wrapper
    ''' turns an empty match into 0, and the DBNull test below guards the same case.
    ''' </summary>
    Public Function GetMin_MaxInstrNoForDD_PO(ByVal strAlphaCode As String, ByVal pBranchId As Integer, ByVal pAcno As Double, Optional ByRef vMin_Max As Short = 1) As Integer
        Dim sSql As String

        Try
            sSql = "Select " & GetIsNullForSQL() & "(" & IIf(vMin_Max = 1, "Min", "Max") & "(InstrumentNumber),0) From " & TableName & _
                        " Where Acno=" & pAcno & " And BranchCode=" & pBranchId & " And InstrumentNumber Is Not Null" & _
                        " And UPPER(InstrumentAlpha)='" & strAlphaCode.ToUpper.Replace("'", "''") & "'"

            Dim dtTemp As DataTable

            dtTemp = OpenDataTable(sSql, TableName, True)

            If dtTemp.Rows.Count > 0 Then
                GetMin_MaxInstrNoForDD_PO = IIf(IsDBNull(dtTemp.Rows(0)(0)), 0, dtTemp.Rows(0)(0))
            Else
                GetMin_MaxInstrNoForDD_PO = 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMin_MaxInstrNoForDD_PO", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the lowest or highest instrument number under an alpha within the branch across
    ''' every account except pAcno. For DD or BC types it is limited to GLPL accounts of the
    ''' matching nature; any other type counts all accounts.
    ''' </summary>
    Public Function GetMin_MaxInstrNoExcludeGivenAc(ByVal strAlphaCode As String, ByVal pBranchId As Integer, ByVal pAcno As Double, _
                    ByVal intRmTp As EnumClass.RemittanceParam, Optional ByRef vMin_Max As Short = 1) As Integer
        Dim sSql As String

        Try
            sSql = "Select " & GetIsNullForSQL() & "(" & IIf(vMin_Max = 1, "Min", "Max") & "(InstrumentNumber),0) From " & TableName & " T,GLPL G" & _
                        " Where T.Acno<>" & pAcno & " And T.Acno=G.Acno" & _
                        " And T.BranchCode=" & pBranchId & " And InstrumentNumber Is Not Null" & _
                        " And UPPER(T.InstrumentAlpha)='" & strAlphaCode.ToUpper.Replace("'", "''") & "'"
            If intRmTp = EnumClass.RemittanceParam.RemitCanclType_DD Then
                sSql = sSql & " And G.AccountNature=" & AccountNatureEnum.DemandDraft
            ElseIf intRmTp = EnumClass.RemittanceParam.RemitCanclType_BC Then
                sSql = sSql & " And G.AccountNature=" & AccountNatureEnum.PayOrder
            End If
            Dim dtTemp As DataTable

            dtTemp = OpenDataTable(sSql, TableName, True)

            If dtTemp.Rows.Count > 0 Then
                GetMin_MaxInstrNoExcludeGivenAc = IIf(IsDBNull(dtTemp.Rows(0)(0)), 0, dtTemp.Rows(0)(0))
            Else
                GetMin_MaxInstrNoExcludeGivenAc = 0
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMin_MaxInstrNoExcludeGivenAc", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds printed instruments (PrintStatus 1) by number for one branch and account. pDDPOInd 1
    ''' limits the search to DD and 2 to BC, while any other value allows both. pBranchId is ByRef
    ''' but is only read.
    ''' </summary>
    Public Function GetRecordByInstrNo_Alpha(ByVal pDDPOInd As Byte, ByRef pBranchId As Integer, ByVal pAcno As Double, ByVal pInstrumentNo As Integer, ByVal pInstrAlpha As String) As DataTable
        Dim sSql As String

        Try
            sSql = "Select " & GetFieldNames(TableName) & " From TrnRemitDetails" & _
                            " Where InstrumentNumber=" & pInstrumentNo & _
                            " And BranchCode=" & pBranchId & _
                            " And Acno=" & pAcno & _
                            " And PrintStatus=1"
            If pDDPOInd = 1 Then    'DD
                sSql = sSql & " And UPPER(SubTrCode)='DD'"
            ElseIf pDDPOInd = 2 Then
                sSql = sSql & " And UPPER(SubTrCode)='BC'"
            End If
            ' A blank alpha skips the alpha condition entirely, so every printed alpha carrying
            ' this number matches; fGetRecordOnDDNo instead treats a blank alpha as null or empty.
            If Trim(pInstrAlpha) <> "" Then
                sSql = sSql & " And UPPER(InstrumentAlpha)='" & pInstrAlpha.ToUpper.Replace("'", "''") & "'"
            End If
            Dim dtTemp As DataTable

            dtTemp = OpenDataTable(sSql, TableName, True)

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByInstrNo_Alpha", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads a printed instrument by account, number, alpha, branch and issue date, then looks up
    ''' its amount. coutInstrAmount is set only when both the remittance row and an authorised,
    ''' uncancelled transaction are found; otherwise it keeps the caller's value.
    ''' </summary>
    Public Function GetRecordByInstrNo_Alpha_Date(ByVal pAcno As Double, ByVal pDDPOInd As Short, ByVal pInstrNo As Integer, ByVal pAlpha As String, ByVal pBranchId As Integer, ByVal pDate As Object, ByRef coutInstrAmount As Decimal) As DataTable
        Dim sSql As String
        Dim lngAuto As Integer
        Dim objBrMaster As dBranchMaster
        Dim dtBrmaster, dtTemp As DataTable
        Dim vAddTblAliasName As String
        Dim mWorkingDate As Object

        Try

            objBrMaster = New dBranchMaster()
            mWorkingDate = System.DBNull.Value

            sSql = "Select " & GetFieldNames(TableName) & " From TrnRemitDetails T" & _
                            " Where T.Acno=" & pAcno & _
                            " And T.InstrumentNumber=" & pInstrNo & _
                            " And UPPER(T.InstrumentAlpha)='" & pAlpha.ToUpper.Replace("'", "''") & "'" & _
                            " And T.BranchCode=" & pBranchId & _
                            " And T.TrnDate='" & GetDateStringForSQL(pDate, False) & "'" & _
                            " And T.PrintStatus=1"
            dtTemp = OpenDataTable(sSql, TableName, True)

            If dtTemp.Rows.Count > 0 Then
                ' Only the first matching remittance row supplies the Auto used for the amount
                ' lookup.
                lngAuto = dtTemp.Rows(0)("Auto")

                dtBrmaster = objBrMaster.GetRecord(pBranchId, Nothing)
                If dtBrmaster.Rows.Count > 0 Then
                    mWorkingDate = dtBrmaster.Rows(0)("WorkingDate")
                End If
                ' This method chooses between DailyTransactions and the combined
                ' MonthlyTransactions table, not a month table from GetTrnMonthTableName.
                If CDate(mWorkingDate) = CDate(pDate) Then
                    vAddTblAliasName = "DailyTransactions"
                Else
                    vAddTblAliasName = "MonthlyTransactions"
                End If
                ' The amount comes only from an authorised transaction with Status null or 0; a
                ' DBNull amount becomes 0.
                sSql = "Select Amount From " & vAddTblAliasName & " Where Auto=" & lngAuto & " And BranchCode=" & pBranchId & " And TrnDate='" & GetDateStringForSQL(pDate, False) & "' And Authorised=1 And " & GetIsNullForSQL() & "(Status,0)=0"
                dtBrmaster = OpenDataTable(sSql, TableName, True)
                If dtBrmaster.Rows.Count > 0 Then
                    coutInstrAmount = IIf(IsDBNull(dtBrmaster.Rows(0)("Amount")), 0, dtBrmaster.Rows(0)("Amount"))
                End If
            End If
            dtBrmaster = Nothing

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByInstrNo_Alpha_Date", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds a printed instrument by alpha, number and issue date without a branch, skipping rows
    ''' whose duplicate status is Cancel, Issued, Paid or Stopped. The branch of the first match
    ''' then decides the working-date table and the amount lookup.
    ''' </summary>
    Public Function GetRecordByAlphaNumDate(ByVal pDDPOInd As RemittanceParam, ByVal pAlpha As String, ByVal pInstrNo As Integer, ByVal pDate As Object, ByRef coutInstrAmount As Decimal) As DataTable
        Dim sSql As String
        Dim lngAuto As Integer
        Dim objBrMaster As dBranchMaster
        Dim dtBrmaster, dtTemp As DataTable
        Dim vAddTblAliasName As String
        Dim mWorkingDate As Object

        Try

            objBrMaster = New dBranchMaster()
            mWorkingDate = System.DBNull.Value

            sSql = "Select " & GetFieldNames(TableName) & " From TrnRemitDetails T where  T.InstrumentNumber=" & pInstrNo
            ' When the alpha is blank, rows with a null InstrumentAlpha also match, as well as
            ' rows whose upper-cased alpha equals the text passed.
            If Trim(pAlpha) = "" Then
                sSql = sSql & "  And (UPPER(T.InstrumentAlpha)='" & pAlpha.ToUpper.Replace("'", "''") & "' or T.InstrumentAlpha is null) "
            Else
                sSql = sSql & "  And UPPER(T.InstrumentAlpha)='" & pAlpha.ToUpper.Replace("'", "''") & "'"
            End If
            sSql = sSql & "  And T.TrnDate='" & GetDateStringForSQL(pDate, False) & "'" & _
                          " And T.PrintStatus=1  and ( T.DupInstrumentStatus not in (" & EnumClass.DupInstrStatusEnum.Cancel & "," & EnumClass.DupInstrStatusEnum.Issued & "," & EnumClass.DupInstrStatusEnum.Paid & "," & EnumClass.DupInstrStatusEnum.Stopped & ")"

            ' This closing parenthesis completes the OR group, so a null DupInstrumentStatus
            ' counts as not yet reissued.
            sSql = sSql & " or T.DupInstrumentStatus is null ) "
            If pDDPOInd = EnumClass.RemittanceParam.RemitCanclType_BC Then
                sSql = sSql & " and UPPER(T.SubTrCode) = 'BC' "
            ElseIf pDDPOInd = EnumClass.RemittanceParam.RemitCanclType_DD Then
                sSql = sSql & " and UPPER(T.SubTrCode) = 'DD' "
            End If
            dtTemp = OpenDataTable(sSql, TableName, True)

            If dtTemp.Rows.Count > 0 Then
                lngAuto = dtTemp.Rows(0)("Auto")

                ' The branch code read from the first remittance row is used for both the branch
                ' master lookup and the transaction query.
                dtBrmaster = objBrMaster.GetRecord(dtTemp.Rows(0)("BranchCode"), Nothing)
                If dtBrmaster.Rows.Count > 0 Then
                    mWorkingDate = dtBrmaster.Rows(0)("WorkingDate")
                End If
                If CDate(mWorkingDate) = CDate(pDate) Then
                    vAddTblAliasName = "DailyTransactions"
                Else
                    vAddTblAliasName = "MonthlyTransactions"
                End If
                sSql = "Select Amount From " & vAddTblAliasName & " Where Auto=" & lngAuto & " And BranchCode=" & dtTemp.Rows(0)("BranchCode") & " And TrnDate='" & GetDateStringForSQL(pDate, False) & "'" & " And Authorised=1 And " & GetIsNullForSQL() & "(Status,0)=0"
                dtBrmaster = OpenDataTable(sSql, TableName, True)
                If dtBrmaster.Rows.Count > 0 Then
                    coutInstrAmount = dtBrmaster.Rows(0)("Amount")
                End If
            End If


            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAlphaNumDate", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts today's authorised, uncancelled, open and unprinted instruments of a SubTrCode for
    ''' the branch, with the same joins and status rules as GetListForPrinting. It is not limited to
    ''' one account or AccountNature. The count is converted to Short on return.
    ''' </summary>
    Public Function GetTotalNonPrintedInstrument(ByVal iBranchId As Integer, ByVal vTrnDate As Object, _
                                                ByVal pSubTrCode As String, ByVal BankSelection As BankSelectionEnum) As Short
        Dim dtTemp As DataTable
        Dim sSql As String

        Try
            sSql = "Select Count(*) From DailyTransactions D,TrnRemitDetails T,BranchMaster B Where UPPER(T.SubTrCode)='" & pSubTrCode.ToUpper().Replace("'", "''") & "' And D.TransactionCode=" & iBranchId & " And B.Code=D.BranchCode" & _
                    " And T.Acno=D.Acno And T.Auto = D.Auto And T.BranchCode = D.BranchCode And D.TrnDate = T.TrnDate" & _
                    " And D.Authorised=1 And " & GetIsNullForSQL() & "(D.Status,0)=0 And (T.InstrumentStatus = 0 Or T.InstrumentStatus Is Null Or T.InstrumentStatus=" & EnumClass.BCPOStatusEnum.Returned & ")" & _
                    " And D.Crdr < " & EnumClass.TransactionNatureEnum.Virtual

            ' The constituent-bank test is the same as in GetListForPrinting, so this count covers
            ' the rows that list shows for the same selection with the NotPrinted status.
            If BankSelection = BankSelectionEnum.OwnBranch Then
                sSql = sSql & " And (T.RemConstituentBankCode Is Null Or T.RemConstituentBankCode=0)"
            ElseIf BankSelection = BankSelectionEnum.OtherBank Then
                sSql = sSql & " And (T.RemConstituentBankCode Is Not Null And T.RemConstituentBankCode>0)"
            End If
            sSql = sSql & " And (T.PrintStatus=0 OR T.PrintStatus is null)"

            dtTemp = OpenDataTable(sSql, TableName, True)
            If dtTemp.Rows.Count > 0 Then
                If IsDBNull(dtTemp.Rows(0)(0)) Then
                    Return 0
                Else
                    Return dtTemp.Rows(0)(0)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalNonPrintedInstrument", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every TrnRemitDetails row, across all branches and accounts, that already uses this
    ''' alpha and number; an empty table means the pair is unused. The number is parsed the same way
    ''' as in fGetRecordOnDDNo.
    ''' </summary>
    Public Function ChekDuplicateInstAlphaNo(ByVal pInstrAlpha As String, ByVal pInstrumentNo As String) As Object
        Dim sSql As String

        Try

            sSql = "Select " & GetFieldNames(TableName) & " From TrnRemitDetails Where InstrumentNumber=" & Long.Parse(pInstrumentNo.Trim, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture) & " And UPPER(InstrumentAlpha)='" & pInstrAlpha.ToUpper.Replace("'", "''") & "'"

            Dim dtTemp As DataTable
            dtTemp = OpenDataTable(sSql, TableName, True)
            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChekDuplicateDraftAlphNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists instruments still open for paid marking between two dates for an account. Indicator 1
    ''' reads DD remittance rows of one branch with InstrumentStatus 0 or null. Indicator 2 reads
    ''' PayOrderTransactions that have no PaymentDate. Indicator 3 reads DD rows of any branch with
    ''' authorised, uncancelled transactions, using DailyTransactions for the working date.
    ''' </summary>
    Public Function GetListForPaidMarking(ByVal Indicator As Short, ByVal AcNo As Long, ByVal FromTrnDate As Date, ByVal ToTrnDate As Date, ByVal pBranchCode As Integer, ByVal pInstNum As Integer, ByVal pWorkingDate As Date) As DataTable
        Dim sSql, sql2 As String
        Dim dtTemp As DataTable
        Dim tbname As String

        Try

            ' When both dates fall in the same month of the same year, one month table is read. For
            ' example, 3 Mar to 28 Mar gives "Trn" & GetMonthName(3, True) & the year of FromTrnDate.
            ' Otherwise MonthlyTransactions is used.
            If Indicator = 1 Then
                If Month(FromTrnDate) = Month(ToTrnDate) And Year(FromTrnDate) = Year(ToTrnDate) Then
                    tbname = "Trn" & GetMonthName(Month(FromTrnDate), True) & Year(FromTrnDate)
                Else
                    tbname = "MonthlyTransactions"
                End If
                sql2 = " SELECT a.TrnDate,a.Auto,a.BranchCode,a.Favouring,b.Amount,a.InstrumentNumber,b.crdr,b.transactioncode FROM TrnRemitDetails a, " & tbname & " b "
                sSql = sql2
                sSql = sSql & " WHERE a.BranchCode=" & pBranchCode & " AND UPPER(a.SubTrCode)='DD' AND " & GetIsNullForSQL() & "(a.InstrumentStatus,0)=0 AND a.TrnDate "
                ' Both dates are formatted with SQLDATEFORMAT(False) and BETWEEN includes both
                ' ends.
                sSql = sSql & " BETWEEN '" & FromTrnDate.ToString(SQLDATEFORMAT(False)) & "' AND '" & ToTrnDate.ToString(SQLDATEFORMAT(False)) & "' AND a.TrnDate=b.TrnDate AND a.Auto=b.Auto AND a.BranchCode=b.BranchCode AND a.AcNo=" & AcNo
                If pInstNum > 0 Then
                    sSql = sSql & " AND a.InstrumentNumber=" & pInstNum
                End If
                sSql = sSql & " ORDER BY a.TrnDate,a.Auto "
            ElseIf Indicator = 2 Then
                ' Constant crdr 0 and BranchCode as transactioncode give pay-order rows the same
                ' columns as the draft queries.
                sql2 = " SELECT TrnDate,Auto,BranchCode,Favouring,Amount,InstrumentNumber,0 as crdr,BranchCode as transactioncode FROM PayOrderTransactions  "
                sSql = sql2
                sSql = sSql & " WHERE " & GetIsNullForSQL() & "(Status,0)=0 AND PaymentDate IS NULL AND BranchCode=" & pBranchCode & " AND TrnDate Between '" & FromTrnDate.ToString(SQLDATEFORMAT(False)) & "' AND '" & ToTrnDate.ToString(SQLDATEFORMAT(False)) & "' AND AcNo=" & AcNo
                If pInstNum > 0 Then
                    sSql = sSql & " AND InstrumentNumber=" & pInstNum
                End If
                sSql = sSql & " ORDER BY TrnDate,Auto "
            ElseIf Indicator = 3 Then
                If Month(FromTrnDate) = Month(ToTrnDate) And Year(FromTrnDate) = Year(ToTrnDate) Then
                    tbname = "Trn" & GetMonthName(Month(FromTrnDate), True) & Year(FromTrnDate)
                Else
                    tbname = "MonthlyTransactions"
                End If
                sql2 = " SELECT a.TrnDate,a.Auto,a.BranchCode,a.Favouring,b.Amount,a.InstrumentNumber,b.crdr,b.transactioncode FROM TrnRemitDetails a, " & tbname & " b "
                sSql = sql2
                sSql = sSql & " WHERE UPPER(a.SubTrCode)='DD' AND " & GetIsNullForSQL() & "(a.InstrumentStatus,0)=0 AND a.TrnDate "
                sSql = sSql & " BETWEEN '" & FromTrnDate.ToString(SQLDATEFORMAT(False)) & "' AND '" & ToTrnDate.ToString(SQLDATEFORMAT(False)) & "' AND a.TrnDate=b.TrnDate AND a.Auto=b.Auto AND a.BranchCode=b.BranchCode AND a.AcNo=" & AcNo
                If pInstNum > 0 Then
                    sSql = sSql & " AND a.InstrumentNumber=" & pInstNum
                End If
                sSql = sSql & " AND " & GetIsNullForSQL() & "(b.status,0) = 0 and b.authorised=1"
                ' Replace swaps every occurrence of the table name. When FromTrnDate is the
                ' working date, the whole query reads dailytransactions. When only ToTrnDate is
                ' the working date, the daily version is joined by UNION to the unchanged
                ' month-table query, so earlier days and the working day are both covered.
                If FromTrnDate = pWorkingDate Then
                    sSql = sSql.Replace(tbname, "dailytransactions")
                ElseIf ToTrnDate = pWorkingDate Then
                    sSql = sSql.Replace(tbname, "dailytransactions") & " Union " & sSql
                End If
                ' With a UNION, this ORDER BY sorts the combined result.
                sSql = sSql & " ORDER BY a.TrnDate,a.Auto "
            End If

            dtTemp = OpenDataTable(sSql, "", True)
            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPaidMarking", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists today's authorised entries of the branch whose remittance rows still have
    ''' InstrDetPending set to 1, filtered by SubTrCode and currency. Commission, exchange and PAN
    ''' fields come back for the detail entry.
    ''' </summary>
    Public Function GetListForInsturentDetailsEntry(ByVal pBranchCode As Integer, ByVal SUBTRCODE As String, ByVal pCurrency As String) As DataTable
        Dim sSql As String

        Try
            ' The LEFT OUTER JOINs attach to Dailytransactions only, so an entry whose operator or
            ' supervisor has no users row still appears, with a null alpha code.
            sSql = "select d.Auto,d.AcNo,a.name as acname,d.amount,r.Commission,r.Exchange,d.currencycode," & _
             " r.DDPANNo,d.cashierauto, " & _
             " d.entrynode,d.operator,d.supervisor,u1.Alphacode as opr,u2.alphacode as Spr,d.branchcode,d.transactioncode " & _
             " from trnRemitDetails r, Accounts A, GLPL G, Dailytransactions d" & _
             " left outer join users u1 on d.operator=u1.code " & _
             " left outer join users u2 on d.supervisor=u2.code  " & _
             " where G.AcNo = A.AcNo and d.trndate = r.trndate And d.auto = r.auto And d.branchcode = r.branchcode " & _
             " and d.acno = a.acno and " & GetIsNullForSQL() & "(r.InstrDetPending,0) = 1 " & _
             " and UPPER(r.SubTrCode)='" & SUBTRCODE.ToUpper().Replace("'", "''") & "' and d.authorised=1 " & _
             " and d.transactioncode=" & pBranchCode

            ' The AccountNature filter applies only to DD and BC codes, compared after
            ' upper-casing.
            If SUBTRCODE.ToUpper() = "DD" Then
                sSql = sSql & " and G.AccountNature=" & EnumClass.AccountNatureEnum.DemandDraft
            ElseIf SUBTRCODE.ToUpper() = "BC" Then
                sSql = sSql & " and G.AccountNature=" & EnumClass.AccountNatureEnum.PayOrder
            End If
            sSql = sSql & " and UPPER(d.CurrencyCode)='" & pCurrency.ToUpper().Replace("'", "''") & "' "

            sSql = sSql & " order by d.auto"

            Dim dtTemp As DataTable
            dtTemp = OpenDataTable(sSql, "", True)
            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForInsturentDetailsEntry", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Re-keys the remittance row of an inter-branch transaction to its new Auto and BranchCode,
    ''' keeping TrnDate. It returns True once ExecuteQuery completes, even if no row matched. A
    ''' database error is rethrown rather than returned as False.
    ''' </summary>
    Public Function UpdateBranchAndAutoNoForInterBranchTrn(ByVal pOrgAutoNo As Integer, ByVal pOrgBranchCode As Integer, ByVal pTrnDate As Date, ByVal pNewAuto As Integer, ByVal pNewBranchCode As Integer) As Boolean
        Dim sSQL As String

        UpdateBranchAndAutoNoForInterBranchTrn = False
        Try

            sSQL = "UPDATE TrnRemitDetails SET Auto = " & pNewAuto & _
                            ",BranchCode=" & pNewBranchCode & _
                            " Where BranchCode = " & pOrgBranchCode & _
                            " And Trndate = '" & GetDateStringForSQL(pTrnDate, False) & _
                            "' And Auto = " & pOrgAutoNo
            ExecuteQuery(sSQL, True, 180)
            UpdateBranchAndAutoNoForInterBranchTrn = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateBranchAndAutoNoForInterBranchTrn", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Fills a grid of draft or BC rows for a branch and date, showing account name, favouring and
    ''' amount. The working-date table is chosen the same way as in fGetRecordOnDDNo. Unlike that
    ''' method, a blank alpha or a zero number drops the condition instead of matching null or zero.
    ''' </summary>
    Public Function fGetRecordOnDDNoAndAmountForGrid(ByVal pBranchId As Integer, ByVal pDDAlpha As String, _
                                        ByVal pDDNo As Integer, ByVal pDDDate As Object, _
                                        ByVal pRemitCancelType As EnumClass.RemittanceParam, _
                                        ByVal pAmount As Decimal, ByVal iPrintedNotPrinted As Short, _
                                        Optional ByVal sQuery As String = "") As DataTable
        Dim dtTemp As DataTable
        Dim sSQL As String
        Dim objBrMaster As dBranchMaster
        Dim dtBrmaster As DataTable
        Dim vAddTblAliasName As String
        Dim mWorkingDate As Object

        Try

            objBrMaster = New dBranchMaster()
            mWorkingDate = System.DBNull.Value

            dtBrmaster = objBrMaster.GetRecord(pBranchId, Nothing)
            If dtBrmaster Is Nothing OrElse dtBrmaster.Rows.Count <= 0 Then
                mWorkingDate = pDDDate
            Else
                mWorkingDate = dtBrmaster.Rows(0)("WorkingDate")
            End If

            If CDate(pDDDate) = CDate(mWorkingDate) Then
                vAddTblAliasName = "DailyTransactions "
            Else
                vAddTblAliasName = GetTrnMonthTableName(pDDDate, True)
            End If

            If IsNothing(sQuery) Or sQuery = "" Then
                ' The remittance row, the transaction and Accounts must share one AcNo, and
                ' RemitBrParameters must exist for that account and the remittance branch.
                sSQL = " Select A.Auto, A.AcNo, AM.Name As AccountName, A.Favouring, B.Amount " & _
                          " From TrnRemitDetails a, " & vAddTblAliasName & " b, Accounts AM, RemitBrParameters RP " & _
                          " Where A.AcNo = AM.AcNo And B.AcNo = AM.AcNo And A.AcNo = RP.AccountCode And A.BranchCode = RP.BranchCode " & _
                          " And b.Transactioncode = " & pBranchId
                If Not IsNothing(pDDAlpha) AndAlso pDDAlpha.Trim().Length <> 0 Then
                    sSQL = sSQL & " and UPPER(a.InstrumentAlpha) = '" & pDDAlpha.ToUpper().Replace("'", "''") & "' "
                End If
                If pDDNo <> 0 Then
                    sSQL = sSQL & " And a.InstrumentNumber = " & pDDNo
                End If
                If pRemitCancelType = EnumClass.RemittanceParam.RemitCanclType_BC Then
                    sSQL = sSQL & " and UPPER(a.subTrCode) = 'BC'"
                ElseIf pRemitCancelType = EnumClass.RemittanceParam.RemitCanclType_DD Then
                    sSQL = sSQL & " and UPPER(a.subTrCode) = 'DD'"
                End If
                ' The date rule is the same as in fGetRecordOnDDNo. Transaction rows must also
                ' have Status 0, and accounts with Status 9 are left out.
                sSQL = sSQL & " and a.auto = b.auto " & _
                      " and ((b.trndate = '" & GetDateStringForSQL(pDDDate, False) & "' and (b.valuedate is null or b.valuedate = b.trndate)) " & _
                      " or (b.valuedate='" & GetDateStringForSQL(pDDDate, False) & "')" & _
                      " and  (b.valuedate is not null and b.valuedate<>b.trndate)) and a.trndate=b.trndate" & _
                      " and b.crdr < " & EnumClass.TransactionNatureEnum.Virtual & _
                      "  And " & GetIsNullForSQL() & " (AM.Status,0) <> 9 and b.Status =0 "
                If pAmount <> 0 Then
                    sSQL = sSQL & " And B.Amount = " & pAmount
                End If
                ' 1 lists printed instruments, but only where RemitBrParameters has
                ' NoCorrectionAfterPrint unset or 0. Any other value lists unprinted instruments.
                If iPrintedNotPrinted = 1 Then
                    sSQL = sSQL & " And " & GetIsNullForSQL() & "(A.PrintStatus,0) = 1" & _
                                  " And " & GetIsNullForSQL() & "(RP.NoCorrectionAfterPrint, 0) = 0 "
                Else
                    sSQL = sSQL & " And " & GetIsNullForSQL() & "(A.PrintStatus,0) = 0 "
                End If
            Else
                sSQL = sQuery
            End If
            dtTemp = OpenDataTable(sSQL, TableName, True)

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetRecordOnDDNoAndAmountForGrid", gModuleName, True)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Lists the alphas and issue details of a DD number for an account and drawee branch, ordered
    ''' by PaymentDate, with SchType taken from one RemitParameters row of the account. The ORACLE
    ''' branch limits that subquery with RowNum &lt; 2, and the other branch uses TOP 1.
    ''' </summary>
    Public Function GetDraftAlphaListByInstNo(ByVal pAcNo As Long, ByVal pRemBranch As Integer, ByVal pDDNo As Long) As DataTable
        Dim sSql As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = "Select t.InstrumentAlpha,t.AcNo,t.BranchCode,t.TrnDate," & _
                        "(Select DebitSchNo from RemitParameters where accountcode=t.acno and RowNum<2) as SchType" & _
                        " From TrnRemitDetails t " & _
                        "Where t.InstrumentNumber=" & pDDNo & _
                        " and UPPER(t.subTrCode) = 'DD'" & _
                        " and t.RemBranchCode=" & pRemBranch & _
                        " and t.AcNo=" & pAcNo & " Order By t.PaymentDate"
            Else
                sSql = "Select t.InstrumentAlpha,t.AcNo,t.BranchCode,t.TrnDate," & _
                        "(Select top 1 DebitSchNo from RemitParameters where accountcode=t.acno) as SchType" & _
                        " From TrnRemitDetails t " & _
                            "Where t.InstrumentNumber=" & pDDNo & _
                            " and UPPER(t.subTrCode) = 'DD'" & _
                            " and t.RemBranchCode=" & pRemBranch & _
                            " and t.AcNo=" & pAcNo & " Order By t.PaymentDate"
            End If
            Dim dtQrTemp As DataTable
            dtQrTemp = OpenDataTable(sSql, TableName, True)
            Return dtQrTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInstAlphaListByInstNo", gModuleName, True)
        End Try

    End Function

    'This function is used by Inward clearing 
    Public Function GetDDRecordByInstrNoForInwardClgAscii(ByVal pBranchId As Integer, ByVal pInstrNo As Integer, ByVal _
      pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByRef pAcno As Double = 0) As DataTable
        Dim strBuild As New System.Text.StringBuilder
        Dim dtTemp As DataTable
        Dim dr As DataRow
        Dim flgDaily As Boolean
        Dim flgMonthly As Boolean

        Try
            With strBuild
                ' AddMonths(-6) clamps the day, so a working date on the 31st of a month whose day
                ' does not exist six months earlier starts the range on that month's last day.
                .Append("select " & GetFieldNames("trnremitdetails", "t") & " from trnremitdetails t " & _
                    " where t.IsForConstituentBank=1 and t.trndate between '" & GetDateStringForSQL(pWorkingDate.AddMonths(-6), False) & _
                    "' and '" & GetDateStringForSQL(pWorkingDate, False) & _
              "'  and t.SubTrCode='DD' and (t.BranchCode=" & pBranchId & " OR t.BranchCode IN(SELECT Code FROM BranchMaster " & _
              "WHERE ParentBranch=" & pBranchId & "))  and t.instrumentnumber=" & pInstrNo)
                If pAcno > 0 Then
                    strBuild.Append(" and t.acno=" & pAcno)
                End If
            End With
            dtTemp = OpenDataTable(strBuild.ToString, "", True)
            If dtTemp.Rows.Count = 0 Then
                Return dtTemp
            End If
            ' A row dated exactly pWorkingDate sets flgDaily and any other row sets flgMonthly.
            ' Dates from both sides set both flags, and the second pass then joins its queries
            ' with UNION ALL.
            For Each dr In dtTemp.Rows
                If CType(dr("trndate"), Date) = pWorkingDate Then
                    flgDaily = True
                Else
                    flgMonthly = True
                End If
            Next
            ' The builder is emptied so the second pass can reuse it for the new query.
            strBuild.Length = 0
            If flgMonthly Then
                With strBuild
                    .Append("select " & GetFieldNames("trnremitdetails", "t") & " from MonthlyTrnView d,trnremitdetails t " & _
                    " where t.auto=d.auto and t.trndate=d.trndate and t.branchcode=d.branchcode and d.status=0 and d.authorised=1 and d.Amount= " & pAmount & _
                    " and d.trndate between '" & GetDateStringForSQL(pWorkingDate.AddMonths(-6), False) & _
                     "' and '" & GetDateStringForSQL(pWorkingDate, False) & _
              "'  and t.SubTrCode='DD' and (t.BranchCode=" & pBranchId & " OR t.BranchCode IN (SELECT Code FROM BranchMaster " & _
              "WHERE ParentBranch=" & pBranchId & "))  and t.instrumentnumber=" & pInstrNo)
                    If pAcno > 0 Then
                        strBuild.Append(" and t.acno=" & pAcno)
                    End If
                End With
            End If
            If flgDaily Then
                If flgMonthly Then
                    strBuild.Append(" Union All ")
                End If
                With strBuild
                    .Append("select " & GetFieldNames("trnremitdetails", "t") & " from DailyTransactions d,trnremitdetails t " & _
                    " where t.auto=d.auto and t.trndate=d.trndate and t.branchcode=d.branchcode" & _
                   " and d.status=0 and d.authorised=1 and d.Amount= " & pAmount & _
              " and t.SubTrCode='DD' and (t.BranchCode=" & pBranchId & " OR t.BranchCode IN (SELECT Code FROM BranchMaster " & _
              "WHERE ParentBranch=" & pBranchId & "))  and t.instrumentnumber=" & pInstrNo)
                    If pAcno > 0 Then
                        strBuild.Append(" and t.acno=" & pAcno)
                    End If
                End With
            End If
            If strBuild.ToString.Trim = "" Then Return dtTemp
            Return OpenDataTable(strBuild.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDRecordByInstrNoForInwardClgAscii", gModuleName, True)
        Finally
            If Not dtTemp Is Nothing Then
                dtTemp.Rows.Clear()
                dtTemp.Clear()
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
            If Not strBuild Is Nothing Then
                strBuild.Length = 0
                strBuild = Nothing
            End If
        End Try
    End Function

    'This function is used by new outward module
    Public Function GetDDRecordByInstrNoForInwardClgAsciiAndRemBranchCode(ByVal pBranchId As Integer, ByVal pInstrNo As Integer, ByVal _
         pAmount As Decimal, ByVal pWorkingDate As Date, Optional ByRef pAcno As Double = 0) As DataTable
        Dim strBuild As New System.Text.StringBuilder
        Dim dtTemp As DataTable
        Dim dr As DataRow
        Dim flgDaily As Boolean
        Dim flgMonthly As Boolean

        Try
            With strBuild
                .Append("select " & GetFieldNames("trnremitdetails", "t") & " from trnremitdetails t " & _
                    " where " & GetIsNullForSQL() & "(t.IsForConstituentBank,0)=1 and t.trndate between '" & GetDateStringForSQL(pWorkingDate.AddMonths(-6), False) & _
                    "' and '" & GetDateStringForSQL(pWorkingDate, False) & _
              "'  and t.SubTrCode='DD' and (t.rembranchcode=" & pBranchId & " OR t.rembranchcode IN(SELECT Code FROM BranchMaster " & _
              "WHERE ParentBranch=" & pBranchId & "))  and t.instrumentnumber=" & pInstrNo)
                If pAcno > 0 Then
                    strBuild.Append(" and t.acno=" & pAcno)
                End If
            End With
            dtTemp = OpenDataTable(strBuild.ToString, "", True)
            If dtTemp.Rows.Count = 0 Then
                Return dtTemp
            End If
            ' The flags split the found rows between the working day and earlier days, exactly as
            ' in the issuing-branch version.
            For Each dr In dtTemp.Rows
                If CType(dr("trndate"), Date) = pWorkingDate Then
                    flgDaily = True
                Else
                    flgMonthly = True
                End If
            Next
            strBuild.Length = 0
            If flgMonthly Then
                With strBuild
                    .Append("select " & GetFieldNames("trnremitdetails", "t") & " from MonthlyTrnView d,trnremitdetails t " & _
                    " where t.auto=d.auto and t.trndate=d.trndate and t.branchcode=d.branchcode and d.status=0 and d.authorised=1 and d.Amount= " & pAmount & _
                    " and d.trndate between '" & GetDateStringForSQL(pWorkingDate.AddMonths(-6), False) & _
                     "' and '" & GetDateStringForSQL(pWorkingDate, False) & _
              "'  and t.SubTrCode='DD' and (t.rembranchcode=" & pBranchId & " OR t.rembranchcode IN (SELECT Code FROM BranchMaster " & _
              "WHERE ParentBranch=" & pBranchId & "))  and t.instrumentnumber=" & pInstrNo)
                    If pAcno > 0 Then
                        strBuild.Append(" and t.acno=" & pAcno)
                    End If
                End With
            End If
            If flgDaily Then
                If flgMonthly Then
                    strBuild.Append(" Union All ")
                End If
                With strBuild
                    .Append("select " & GetFieldNames("trnremitdetails", "t") & " from DailyTransactions d,trnremitdetails t " & _
                    " where t.auto=d.auto and t.trndate=d.trndate and t.branchcode=d.branchcode" & _
                   " and d.status=0 and d.authorised=1 and d.Amount= " & pAmount & _
              " and t.SubTrCode='DD' and (t.rembranchcode=" & pBranchId & " OR t.rembranchcode IN (SELECT Code FROM BranchMaster " & _
              "WHERE ParentBranch=" & pBranchId & "))  and t.instrumentnumber=" & pInstrNo)
                    If pAcno > 0 Then
                        strBuild.Append(" and t.acno=" & pAcno)
                    End If
                End With
            End If
            If strBuild.ToString.Trim = "" Then Return dtTemp
            Return OpenDataTable(strBuild.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDDRecordByInstrNoForInwardClgAsciiAndRemBranchCode", gModuleName, True)
        Finally
            If Not dtTemp Is Nothing Then
                dtTemp.Rows.Clear()
                dtTemp.Clear()
                dtTemp.Dispose()
                dtTemp = Nothing
            End If
            If Not strBuild Is Nothing Then
                strBuild.Length = 0
                strBuild = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists constituent-bank drafts issued by the branch between two dates, with amount, status,
    ''' drawee codes and the ConstituentBranch name. When both dates equal the working date, only
    ''' DailyTransactions is read. Otherwise its rows are combined by UNION with monthlytrnview.
    ''' Transactions must be authorised, have Status 0 and Type below 26, and post to an account
    ''' listed in constituentbank.
    ''' </summary>
    Public Function GetListForDDAsciiCYTENOR(ByVal mFormtype As GenerateAsciiFile, ByVal iBranchId As Integer, ByVal dblDDAcNo As Double, ByVal SUBTRCODE As String, ByRef AdviceType As BCPOStatusEnum, ByVal vStartDate As Object, _
            ByVal vEndDate As Object, ByRef BankSelection As BankSelectionEnum, ByVal lngRemBranchCode As Integer, ByVal mWorkingDate As Object) As DataTable
        Dim sSql As String

        Try

            sSql = ""
            ' The And here evaluates all three CDate calls, so each of mWorkingDate, vStartDate
            ' and vEndDate must convert to a date or the call throws.
            If CDate(mWorkingDate) = CDate(vStartDate) And CDate(mWorkingDate) = CDate(vEndDate) Then
                sSql = "select t.trndate ,t.InstrumentNumber,b.Amount , t.Favouring, d.name as BrName,InstrumentStatus,RemConstituentBankCode,RemConstituentBranchcode,t.branchcode " & _
                    " from TrnRemitDetails t , ConstituentBranch d , (select auto, trndate , Amount  From DailyTransactions " & _
                    " Where BranchCode = " & iBranchId & " and Authorised=1 and status = 0 and type < 26  and trnDate >='" & GetDateStringForSQL(vStartDate, False) & _
                    "' and  trnDate <='" & GetDateStringForSQL(vEndDate, False) & "' and acno in (select acno  from constituentbank)  ) b " & _
                    "    where UPPER(t.Subtrcode)='DD' and t.Auto =b.Auto and t.trndate = b.trndate and t.RemConstituentBranchcode=d.cbrCode   and t.trnDate >='" & GetDateStringForSQL(vStartDate, False) & _
                        "' and  t.trnDate <='" & GetDateStringForSQL(vEndDate, False) & _
                        "'   order by t.trndate,t.Auto "
            Else
                sSql = "select t.trndate ,t.InstrumentNumber,b.Amount , t.Favouring, d.name as BrName,InstrumentStatus,RemConstituentBankCode,RemConstituentBranchcode,t.branchcode " & _
                    " from TrnRemitDetails t , ConstituentBranch d , (select auto, trndate , Amount  From DailyTransactions  Where BranchCode = " & iBranchId & _
                    " and Authorised=1 and status = 0 and type < 26  and trnDate >='" & GetDateStringForSQL(vStartDate, False) & _
                    "' and  trnDate <='" & GetDateStringForSQL(vEndDate, False) & "' and acno in(select acno  from constituentbank)  Union  " & _
                    "select auto, trndate , Amount  From monthlytrnview  Where BranchCode = " & iBranchId & _
                    " and Authorised=1 and status = 0 and type < 26 and trnDate >='" & GetDateStringForSQL(vStartDate, False) & _
                    "' and  trnDate <='" & GetDateStringForSQL(vEndDate, False) & "' and acno in(select acno  from constituentbank) ) b " & _
                    "    where UPPER(t.Subtrcode)='DD' and t.Auto =b.Auto and t.trndate = b.trndate and t.RemConstituentBranchcode=d.cbrCode   and t.trnDate >='" & GetDateStringForSQL(vStartDate, False) & _
                        "' and  t.trnDate <='" & GetDateStringForSQL(vEndDate, False) & _
                        "'   order by t.trndate,t.Auto "
            End If

            Dim dtTemp As DataTable

            dtTemp = OpenDataTable(sSql, TableName, True)

            Return dtTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDDAsciiCYTENOR", gModuleName, True)
        End Try
    End Function

	''' <summary>
	''' Reads remittance rows by exact branch, Auto and transaction date from TrnRemitDetails alone,
	''' without the working-date lookup or transaction join that GetRecord uses. A supplied sQuery
	''' is run instead.
	''' </summary>
	Public Function GetRecordByAuto(ByVal BranchID As Integer, ByVal TrnDate As Date, _
						        ByVal auto_Renamed As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
		Dim sSql As String

		Try

			If IsNothing(sQuery) Then
				sSql = "Select " & GetFieldNames(TableName) & " From TrnRemitDetails" & _
					   " Where BranchCode = " & BranchID & " And Auto = " & auto_Renamed & _
					   " and Trndate = '" & GetDateStringForSQL(TrnDate, False) & "'"
			Else
				sSql = sQuery
			End If

			Dim dtTemp As DataTable

			dtTemp = OpenDataTable(sSql, TableName, True)

			Return dtTemp

		Catch ex As Exception
			Throw LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
		End Try
	End Function

End Class
