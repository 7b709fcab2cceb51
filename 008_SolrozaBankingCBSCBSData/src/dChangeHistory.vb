' Reads and maintains ChangeHistory, where each row holds the old and new value of one field,
' identified by a table code and a field code and keyed further by branch, batch, account and
' first and second codes. Nearly every method concatenates SQL text and hands it to OpenDataTable,
' ExecuteScalar or ExecuteQuery, choosing Oracle or SQL Server syntax by DBType. Table and field
' codes resolve through TableAndFieldNames, which GenerateTableFieldsList rebuilds from tablelist
' and the database catalog. Rows wait at Authorised 0 until the update methods set 1, or 9 when
' pIsRejected is True, and SqlNumber and SqlNumberList vet numeric text before it is spliced in.
Imports Solroza.Banking.CBS.Enums
Imports DEConstants = Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' Every public method wraps its work in Try and, on any exception, throws what LANVOVEXError
''' builds from the exception, the method name and gModuleName, so callers meet one error path.
''' Numeric parameters typed as Double, Integer, Int16 or Byte are concatenated into the SQL
''' directly, while Object and comma-list parameters go through SqlNumber or SqlNumberList and raise
''' ArgumentException when they are not numeric.
''' </summary>
Public Class dChangeHistory

    Inherits DataCommon
    Implements IDisposable

    ''' <summary>
    ''' Name given to most DataTables returned here, passed as the second argument to OpenDataTable,
    ''' and the table GetListByBatchId hands to dbHelper.GetSelectQuery. Methods that call
    ''' OpenDataTable with one argument, or with their own method name as the two report builders
    ''' do, return tables under other names, so a caller that looks a table up by name must know
    ''' which method produced it.
    ''' </summary>
    Const TableName = "ChangeHistory"
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch so a wrapped error names this class along with the
    ''' failing method.
    ''' </summary>
    Const gModuleName = "Solroza.Banking.CBS.CBSData.dChangeHistory"

#Region "Class Public Methods"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Callers hold this object in a Using block; leaving the block closes the connection.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        cnClose()
    End Sub

    ''' <summary>
    ''' Returns ChangeHistory rows matching one branch, batch, table code, field code, first code
    ''' and second code, or runs whatever query the caller supplies in sQuery instead. The built
    ''' query starts from dbHelper.GetSelectQuery, so its column list comes from that helper. All
    ''' six keys are joined as equality tests, so a value of 0 is matched literally rather than
    ''' treated as a wildcard.
    ''' </summary>
    Public Function GetRecord(ByVal BranchID As Integer, ByVal BatchID As Integer, ByVal TableID As Int16, ByVal FieldID As Int16, ByVal lgFirstCd As Int64, ByVal lgSecondCd As Int64, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' The query is built only when sQuery is blank, and because sQuery is ByRef the built
            ' text is written back into the caller's variable. Reusing that variable on a later
            ' call repeats the first query even when the key arguments change; pass a fresh empty
            ' string to get a query for new keys.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("changehistory") & " where branchcode = " & BranchID & _
               " and batchid = " & BatchID & " and tablecode = " & TableID & " and fieldcode = " & FieldID & " and firstcode=" & lgFirstCd & " and secondcode=" & lgSecondCd
            End If
            Return OpenDataTable(sQuery, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves added and changed rows of a ChangeHistory DataTable through UpdateDataTable and
    ''' returns its result. On Oracle the Auto key is filled in here before saving, so each Added
    ''' row first takes the next SEQ_CHANGEHISTORY value; Modified and Deleted rows keep the Auto
    ''' they already carry, and on other database types Auto is left untouched by this method. The
    ''' table must contain an Auto column when running on Oracle.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            If DBType = DEConstants.DataBaseTypeEnum.ORACLE Then
                Dim ctr As Int16
                For ctr = 0 To dt.Rows.Count - 1
                    If dt.Rows(ctr).RowState = DataRowState.Added AndAlso DBType = DEConstants.DataBaseTypeEnum.ORACLE Then
                        ' One sequence call per added row: a table with three new rows advances
                        ' SEQ_CHANGEHISTORY three times and gives those rows three different Auto
                        ' values in row order.
                        dt.Rows(ctr)("Auto") = GetNextSequenceValue("SEQ_CHANGEHISTORY")
                    End If
                Next
            End If

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Looks up the TableNumber registered in TableAndFieldNames for a table name and returns it as
    ''' Int16. TableAndFieldNames holds one row per field, so several rows match one table;
    ''' ExecuteScalar takes the first column of the first row, and every field row of one table
    ''' carries the same number. A matching row whose TableNumber is null yields 0 through nvl or
    ''' isnull.
    ''' </summary>
    Public Function GetTableCode(ByRef pTableName As String) As Int16
        Try
            Dim lsSQL As String = ""
            ' Oracle upper-cases both sides, so 'limitaccount' and 'LimitAccount' match there; the
            ' SQL Server text compares the name as given and leaves case handling to the column's
            ' collation. Single quotes are doubled in both, so a name like A'B is written as
            ' 'A''B' inside the literal.
            If Me.DBType = DEConstants.DataBaseTypeEnum.ORACLE Then
                lsSQL = "Select nvl(TableNumber,0) from TableAndFieldNames where UPPER(TableName) = '" & Replace(pTableName.ToUpper, "'", "''") & "'"
            Else
                lsSQL = "Select isnull(TableNumber,0) from TableAndFieldNames where TableName = '" & Replace(pTableName, "'", "''") & "'"
            End If
            ' ExecuteScalar returns an Object that is converted implicitly to Int16 on return, so
            ' a stored number outside the Int16 range raises an overflow, which the Catch wraps.
            Return ExecuteScalar(lsSQL, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableCode", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns the FieldNumber of one column of one table, with the same case and quote rules as
    ''' GetTableCode: upper-cased comparison of both names on Oracle, plain comparison on SQL
    ''' Server. GenerateTableFieldsList writes field numbers as the column ordinal minus one, so the
    ''' first column of a table is field 0. The fSet methods and several list methods call this at
    ''' run time instead of hard-coding field numbers.
    ''' </summary>
    Public Function GetFieldCode(ByRef pTableName As String, ByRef pFieldName As String) As Int16
        Try
            Dim sQuery As String
            If DBType = DEConstants.DataBaseTypeEnum.ORACLE Then
                sQuery = "Select nvl(FieldNumber,0) from TableAndFieldNames where UPPER(TableName) = '" & Replace(pTableName.ToUpper, "'", "''") & "' and UPPER(FieldName) = '" & Replace(pFieldName.ToUpper, "'", "''") & "'"
            Else
                sQuery = "Select isnull(FieldNumber,0) from TableAndFieldNames where TableName = '" & Replace(pTableName, "'", "''") & "' and FieldName = '" & Replace(pFieldName, "'", "''") & "'"
            End If
            Return ExecuteScalar(sQuery, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFieldCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns history for one field looked up under InsuranceMaster: with pForEffOrRenDate 1, the
    ''' OldValue and NewValue pairs of the EffectiveDate field ordered by OldValue; with 2, every
    ''' column of the RenewalDate field's rows. Rows are picked by the fixed table code 96, the
    ''' field code, the account and FirstCode equal to pLimitNo, with no authorisation filter, so
    ''' pending and Authorised 9 rows come back too. Only 1 and 2 build a query; any other value
    ''' passes an empty string to OpenDataTable.
    ''' </summary>
    Public Function fSetInsDates(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pLimitNo As Object, ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim sSql As String = ""
            Dim sCs As String = ""
            Dim iDrawingFieldCode As Int16
            Dim ieffectivefield As Object
            Dim irenewalfield As Object

            ' Each GetFieldCode call is its own database round trip, so one call of this method
            ' runs three lookups before the history query itself.
            iDrawingFieldCode = GetFieldCode("InsuranceMaster", "DrawingPower")
            ieffectivefield = GetFieldCode("InsuranceMaster", "EffectiveDate")
            irenewalfield = GetFieldCode("InsuranceMaster", "RenewalDate")
            sCs = " ("
            sCs = sCs & ieffectivefield & "," & irenewalfield
            sCs = sCs & ") "
            ' pLimitNo is an Object and passes through SqlNumber, so a limit number such as ' 2 '
            ' is trimmed to 2, while a non-numeric value raises ArgumentException before the
            ' history query runs; pAcno is a Double concatenated as it stands.
            If pForEffOrRenDate = 1 Then
                sSql = " Select OldValue,NewValue from changehistory " & _
                      "where tablecode = " & 96 & " and fieldcode = " & ieffectivefield & " and acno = " & pAcno _
                      & " and firstcode = " & SqlNumber(pLimitNo) & " order by oldvalue "
            ElseIf pForEffOrRenDate = 2 Then
                ' This branch takes its column list from dbHelper.GetSelectQuery and has no ORDER
                ' BY, so callers receive full rows in whatever order the database returns them,
                ' unlike branch 1.
                sSql = dbHelper.GetSelectQuery("changehistory") & " where tablecode = " & 96 & " and fieldcode = " & irenewalfield _
                       & " and firstcode = " & SqlNumber(pLimitNo) & " and acno = " & pAcno

            End If

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetInsDates", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as fSetInsDates, but for the DocumentDate and DocRenewalDate fields looked up
    ''' under LimitAccount, with two differences: the limit number is matched against SecondCode,
    ''' and only rows with authorised = 1 are returned, so rows at 0 or 9 never appear. Branch 1
    ''' adds CorrDate to the selected columns, and any pForEffOrRenDate other than 1 selects the
    ''' renewal-field query instead of leaving the query empty.
    ''' </summary>
    Public Function fSetDocDates(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pLimitNo As Object, ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim sSql As String = ""
            Dim sCs As String = ""
            Dim iDrawingFieldCode As Int16
            Dim itableUpdatefield As Object
            Dim irenewalfield As Object

            iDrawingFieldCode = GetFieldCode("LimitAccount", "DrawingPower")
            itableUpdatefield = GetFieldCode("LimitAccount", "DocumentDate")
            irenewalfield = GetFieldCode("LimitAccount", "DocRenewalDate")
            sCs = " ("
            sCs = sCs & itableUpdatefield & "," & irenewalfield
            sCs = sCs & ") "
            If pForEffOrRenDate = 1 Then
                sSql = " Select OldValue,NewValue,CorrDate from changehistory " & _
                      "where tablecode = " & 96 & " and fieldcode = " & itableUpdatefield & " and acno = " & pAcno _
                      & " and secondcode = " & SqlNumber(pLimitNo) & " and authorised = 1 order by oldvalue "
            Else
                ' Full-row query for the renewal field; apart from the field code and the missing
                ' ORDER BY, its filters are the same as in branch 1.
                sSql = dbHelper.GetSelectQuery("changehistory") & " where tablecode = " & 96 & " and fieldcode = " & irenewalfield _
                      & " and secondcode = " & SqlNumber(pLimitNo) & " and authorised = 1 " & " and acno = " & pAcno
            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetDocDates", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Twin of fSetDocDates for the StockEffectiveDate and StockRenewalDate fields of LimitAccount:
    ''' SecondCode holds the limit number, authorised = 1 is required, and any value other than 1
    ''' selects the renewal query. Branch 1 returns only OldValue and NewValue, without the CorrDate
    ''' column that fSetDocDates and fSetReveiwDates add.
    ''' </summary>
    Public Function fSetStockDates(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pLimitNo As Object, ByVal pForEffOrRenDate As Byte) As DataTable
        Try
            Dim sSql As String = ""
            Dim sCs As String = ""
            Dim iDrawingFieldCode As Int16
            Dim itableUpdatefield As Object
            Dim irenewalfield As Object

            iDrawingFieldCode = GetFieldCode("LimitAccount", "DrawingPower")
            itableUpdatefield = GetFieldCode("LimitAccount", "StockEffectiveDate")
            irenewalfield = GetFieldCode("LimitAccount", "StockRenewalDate")
            sCs = " ("
            sCs = sCs & itableUpdatefield & "," & irenewalfield

            sCs = sCs & ") "
            If pForEffOrRenDate = 1 Then
                sSql = " Select OldValue,NewValue from changehistory " & _
                      "where tablecode = " & 96 & " and fieldcode = " & itableUpdatefield & " and acno = " & pAcno _
                      & " and secondcode = " & SqlNumber(pLimitNo) & " and authorised = 1 order by oldvalue "
            Else
                sSql = dbHelper.GetSelectQuery("changehistory") & " where tablecode = " & 96 & " and fieldcode = " & irenewalfield _
                      & " and secondcode = " & SqlNumber(pLimitNo) & " and authorised = 1 " & " and acno = " & pAcno

            End If

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetStockDates", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Twin of fSetDocDates for the ReviewDate and NextReviewDate fields of LimitAccount, including
    ''' CorrDate in branch 1. The variables are declared before Try here, which changes nothing
    ''' about error handling: failures in GetFieldCode and OpenDataTable are still wrapped by the
    ''' Catch.
    ''' </summary>
    Public Function fSetReveiwDates(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pLimitNo As Object, ByVal pForEffOrRenDate As Byte) As DataTable

        Dim sSql As String = ""
        Dim sCs As String = ""
        Dim iDrawingFieldCode As Int16
        Dim itableUpdatefield, irenewalfield As Object
        Try
            iDrawingFieldCode = GetFieldCode("LimitAccount", "DrawingPower")
            itableUpdatefield = GetFieldCode("LimitAccount", "ReviewDate")
            irenewalfield = GetFieldCode("LimitAccount", "NextReviewDate")
            sCs = " ("
            sCs = sCs & itableUpdatefield & "," & irenewalfield

            sCs = sCs & ") "
            If pForEffOrRenDate = 1 Then
                sSql = " Select OldValue,NewValue,CorrDate from changehistory " & _
                      "where tablecode = " & 96 & " and fieldcode = " & itableUpdatefield & " and acno = " & pAcno _
                      & " and secondcode = " & SqlNumber(pLimitNo) & " and authorised = 1 order by oldvalue "
            Else
                sSql = dbHelper.GetSelectQuery("changehistory") & " where tablecode = " & 96 & " and fieldcode = " & irenewalfield _
                      & " and secondcode = " & SqlNumber(pLimitNo) & " and authorised = 1 " & " and acno = " & pAcno

            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetReveiwDates", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns, whatever the authorisation state, the history of the DrawingPower field of
    ''' LimitAccount for one account and limit, with OldValue, NewValue and EffectiveDate ordered by
    ''' EffectiveDate so a caller can walk the values in the order they took effect. pLimitNo is an
    ''' Integer matched against FirstCode, unlike the date methods above that match SecondCode, and
    ''' it is concatenated directly without SqlNumber.
    ''' </summary>
    Public Function fSetDrawingPower(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pLimitNo As Integer) As DataTable

        Dim sSql As String
        Dim sCs As String = ""
        Dim iDrawingFieldCode As Int16

        Try
            iDrawingFieldCode = GetFieldCode("LimitAccount", "DrawingPower")
            sCs = " ("
            sCs = sCs & iDrawingFieldCode
            sCs = sCs & ") "
            sSql = " Select OldValue,NewValue,EffectiveDate from changehistory " & _
                   "where tablecode = " & 96 & " and fieldcode = " & iDrawingFieldCode & " and acno = " & pAcno _
                   & " and firstcode = " & pLimitNo & " order by EffectiveDate "

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetDrawingPower", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same query as fSetDrawingPower for the Amount field of LimitAccount. pLimitNo is a Byte
    ''' here, so only limit numbers from 0 through 255 can be passed in.
    ''' </summary>
    Public Function fSetLimitAmount(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pLimitNo As Byte) As DataTable

        Dim sSql As String
        Dim sCs As String = ""
        Dim iDrawingFieldCode As Int16
        Try
            iDrawingFieldCode = GetFieldCode("LimitAccount", "Amount")
            sCs = " ("
            sCs = sCs & iDrawingFieldCode
            sCs = sCs & ") "
            sSql = " Select OldValue,NewValue,EffectiveDate from changehistory " & _
                   "where tablecode = " & 96 & " and fieldcode = " & iDrawingFieldCode & " and acno = " & pAcno _
                   & " and firstcode = " & pLimitNo & " order by EffectiveDate "

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetLimitAmount", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the history of the PLRRate field of AccountMaster for one account under the fixed
    ''' table code 3, the code GenerateTableFieldsList assigns to AccountMaster, with OldValue,
    ''' NewValue and CorrDate ordered by OldValue. Only the PLRRate field code reaches the query,
    ''' and no authorisation or branch filter is applied, so every change recorded for that field of
    ''' the account is returned.
    ''' </summary>
    Public Function fSetIncrPLrRate(ByVal pAcno As Double, ByVal pBranchCode As Integer, ByVal pStartDt As Date, ByVal pEndDt As Date, ByVal pForEffOrRenDate As Byte) As DataTable


        Dim sSql As String
        Dim sCs As String = ""
        Dim iDrawingFieldCode As Int16
        Dim isDate As Object
        Dim irenewalfield As Object
        Dim iPLRfield As Short

        Try
            iDrawingFieldCode = GetFieldCode("LimitAccount", "DrawingPower")
            isDate = GetFieldCode("AccountMaster", "StockEffectiveDate")
            irenewalfield = GetFieldCode("LimitAccount", "StockRenewalDate")
            iPLRfield = GetFieldCode("AccountMaster", "PLRRate")
            sCs = " ("
            sCs = sCs & isDate & "," & irenewalfield
            sCs = sCs & ") "
            sSql = " Select OldValue,NewValue,CorrDate from changehistory " & _
                   "where tablecode = " & 3 & " and fieldcode = " & iPLRfield & " and acno = " & pAcno _
                   & " order by oldvalue "

            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fSetIncrPLrRate", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending corrections for one account in one branch: rows with authorised = 0 and a
    ''' positive AcProcess, where a null AcProcess counts as 0 and is therefore left out.
    ''' GetIsNullForSQL supplies the null-replacement function name of the current database, so one
    ''' text serves both. The inner join with users drops any row whose Operator has no Users row,
    ''' and the leading empty processname column is a placeholder for the caller to fill. Rows come
    ''' in batchid order.
    ''' </summary>
    Public Function GetListForAccountCorrection(ByVal dblAcNo As Double, ByVal lgBranchId As Integer) As DataTable
        Dim sSQL As String
        Try
            sSQL = "select '' as processname,ch.olddesc,ch.newdesc,ch.CorrSysDate,u.alphacode,ch.node,ch.batchid,ch.secondcode," & _
                   "ch.AcProcess,ch.Operator,ch.fieldcode,ch.oldvalue,ch.NewValue from changehistory ch,users u where ch.Acno = " & dblAcNo & _
                   " and ch.authorised=0 and ch.branchcode=" & lgBranchId & " and (" & GetIsNullForSQL() & "(ch.AcProcess,0)>0) And ch.Operator = u.Code "
            sSQL = sSQL & " order by ch.batchid"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAccountCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Closes the pending corrections of one account batch in one branch by setting authorised = 1
    ''' and storing the supervisor code. Only rows still at authorised = 0 change, so a second run
    ''' leaves earlier results alone. It returns True whenever the update executes without an
    ''' exception, including when no row matched.
    ''' </summary>
    Public Function MarkCorrectedAccount(ByVal iBranchCode As Integer, ByVal dblAcNo As Double, ByVal sprUserID As Integer, ByVal lgBatchId As Integer) As Boolean
        Dim sSQL As String
        Try
            sSQL = " update changehistory set authorised = 1, supervisor = " & sprUserID & " where authorised = 0 And acno = " & dblAcNo & " and batchid=" & lgBatchId & " And branchcode = " & iBranchCode
            ExecuteQuery(sSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkCorrectedAccount", gModuleName)
        End Try
    End Function

    Public Function GetListByBatchIdsForAcRejectionAutho(ByVal dblAcNo As Double, ByVal lgBranchId As Integer, ByVal lgBatchId As Integer) As DataTable

        Try
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchIdsForAcRejectionAutho", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns pending (Authorised = 0) rows of one branch for a batch or a comma-separated list of
    ''' batches, narrowed by table code, account and second code when those are supplied. An
    ''' optional argument left as Nothing adds no condition. Object arguments pass through
    ''' SqlNumber, so a non-numeric table code or second code raises ArgumentException.
    ''' </summary>
    Public Function GetListByBatchId(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, Optional ByRef pAcno As Object = Nothing, Optional ByRef pSecondId As Object = Nothing, Optional ByRef pTableID As Object = Nothing, Optional ByVal pBatchId As String = "") As DataTable
        Dim sSQL As String
        Try
            If Not IsNothing(pTableID) Then
                ' A table code of 0 short-circuits to a query whose Where 1=2 can match nothing,
                ' giving the caller an empty table with the full ChangeHistory column layout, for
                ' example to bind a grid or add new rows to.
                If pTableID = 0 Then
                    sSQL = dbHelper.GetSelectQuery(TableName) & " Where 1=2"
                    Return OpenDataTable(sSQL, TableName)
                End If
            End If

            sSQL = dbHelper.GetSelectQuery(TableName) & " Where BranchCode=" & pBranchId
            ' A non-empty pBatchId list takes precedence and pBatchNo is then ignored: pBatchId
            ' '12, 15' becomes BatchId in (12,15). With pBatchId empty the single pBatchNo is
            ' used, and 0 is matched literally.
            If (pBatchId & "").Trim <> "" Then
                sSQL = sSQL & " And BatchId in (" & SqlNumberList(pBatchId) & ")"
            Else
                sSQL = sSQL & " And BatchId=" & pBatchNo
            End If
            If Not IsNothing(pTableID) Then
                sSQL = sSQL & " And TableCode=" & SqlNumber(pTableID)
            End If
            ' The account filter applies only when Val of pAcno is positive, so 0, a negative
            ' number or text starting with a non-digit adds no account condition. Text like '12x'
            ' has Val 12, passes this test and then raises ArgumentException inside SqlNumber.
            If Not IsNothing(pAcno) AndAlso Val(pAcno) > 0 Then
                sSQL = sSQL & " And Acno=" & SqlNumber(pAcno)
            End If
            If Not IsNothing(pSecondId) Then
                sSQL = sSQL & " And SecondCode=" & SqlNumber(pSecondId)
            End If
            sSQL = sSQL & " And Authorised=0"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchId", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns OldValue, NewValue, FieldCode and the field's name for pending rows matching the
    ''' same branch, batch and optional filters as GetListByBatchId, plus an optional FirstCode. The
    ''' inner join to TableAndFieldNames on both table number and field number drops any history row
    ''' whose field is not registered there, for instance after GenerateTableFieldsList rebuilt the
    ''' list without that column.
    ''' </summary>
    Public Function GetListByBatchIdForReversal(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, Optional ByRef pAcno As Object = Nothing, Optional ByRef pSecondId As Object = Nothing, Optional ByRef pFirstId As Object = Nothing, Optional ByRef pTableID As Object = Nothing, Optional ByVal pBatchId As String = "") As DataTable
        Dim sSQL As String
        Try
            sSQL = "Select H.OldValue,H.NewValue,H.FieldCode,t.FieldName from ChangeHistory  H,tableandfieldnames T Where T.TableNumber = H.TableCode And T.FieldNumber = H.FieldCode And H.BranchCode=" & pBranchId
            If (pBatchId & "").Trim <> "" Then
                sSQL = sSQL & " And H.BatchId in (" & SqlNumberList(pBatchId) & ")"
            Else
                sSQL = sSQL & " And H.BatchId=" & pBatchNo
            End If
            If Not IsNothing(pTableID) Then
                sSQL = sSQL & " And H.TableCode=" & SqlNumber(pTableID)
            End If
            If Not IsNothing(pAcno) AndAlso Val(pAcno) > 0 Then
                sSQL = sSQL & " And H.Acno=" & SqlNumber(pAcno)
            End If
            If Not IsNothing(pFirstId) Then
                sSQL = sSQL & " And H.Firstcode=" & SqlNumber(pFirstId)
            End If

            If Not IsNothing(pSecondId) Then
                sSQL = sSQL & " And H.SecondCode=" & SqlNumber(pSecondId)
            End If
            If Not IsNothing(pSecondId) Then
                sSQL = sSQL & " And H.SecondCode=" & SqlNumber(pSecondId)
            End If
            sSQL = sSQL & " And H.Authorised=0"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByBatchIdForReversal", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Marks every row of one batch, or of a comma-separated list of batches, in a branch as
    ''' Authorised 1, or 9 when pIsRejected is True, and stores the supervisor. Unlike
    ''' MarkCorrectedAccount there is no Authorised = 0 condition, so rows already marked are
    ''' overwritten too. AuthoNode and AuthoDate are not touched here; MarkhistoryAutho sets them.
    ''' Returns True whenever the update runs without raising.
    ''' </summary>
    Public Function UpdateCorrectionBatch(ByVal lgBatchId As Integer, ByVal lgBranchId As Integer, ByVal iSpr As Integer, Optional ByVal pBatchId As String = "", Optional ByVal pIsRejected As Boolean = False) As Boolean
        Dim sSQL As String
        Try
            If (pBatchId & "").Trim <> "" Then
                sSQL = "Update ChangeHistory Set Authorised=" & IIf(pIsRejected, 9, 1) & ",Supervisor=" & iSpr & " Where BatchId in(" & SqlNumberList(pBatchId) & ") And BranchCode=" & lgBranchId
            Else
                sSQL = "Update ChangeHistory Set Authorised=" & IIf(pIsRejected, 9, 1) & ",Supervisor=" & iSpr & " Where BatchId=" & lgBatchId & " And BranchCode=" & lgBranchId
            End If

            ExecuteQuery(sSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCorrectionBatch", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Authorises every change recorded for one guarantee of an account in a branch, whatever its
    ''' batch or current state. The account number is matched twice, as AcNo and as FirstCode, the
    ''' same layout GetListForGuaranteeIssueCorrection reads, and SecondCode carries the guarantee
    ''' number.
    ''' </summary>
    Public Function UpdateCorrectionBatchOfGuarantee(ByVal iSpr As Integer, ByVal lgBranchId As Integer, ByVal pAcno As Double, ByVal pGuaranteeNo As Int16) As Boolean
        Dim sSQL As String
        Try
            sSQL = "Update ChangeHistory Set Authorised=1,Supervisor=" & iSpr & " Where BranchCode=" & lgBranchId & " And AcNo =" & pAcno & " And FirstCode =" & pAcno & " And SecondCode =" & pGuaranteeNo
            ExecuteQuery(sSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCorrectionBatchOfGuarantee", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending changes to one table in a branch with the operator's AlphaCode, narrowed by
    ''' account, first code and second code when those are supplied. Each supplied value must be a
    ''' number or numeric text, since SqlNumber raises ArgumentException otherwise. No ORDER BY is
    ''' applied, so row order is left to the database.
    ''' </summary>
    Public Function GetCorrectedListByTableCode(ByVal pBranchId As Integer, ByVal pTableCode As Int16, Optional ByRef pAcno As Object = Nothing, Optional ByRef pFirstCd As Object = Nothing, Optional ByRef pSecondCd As Object = Nothing) As DataTable
        Dim sSQL As String
        Try
            sSQL = "Select H.BatchId,H.OldValue,H.OldDesc,H.NewValue,H.NewDesc,U.AlphaCode From ChangeHistory H,Users U Where U.Code=H.Operator And H.Authorised=0 And H.BranchCode=" & pBranchId & " And H.TableCode=" & pTableCode
            If Not IsNothing(pAcno) Then
                sSQL = sSQL & " And H.Acno=" & SqlNumber(pAcno)
            End If
            If Not IsNothing(pFirstCd) Then
                sSQL = sSQL & " And H.FirstCode=" & SqlNumber(pFirstCd)
            End If
            If Not IsNothing(pSecondCd) Then
                sSQL = sSQL & " And H.SecondCode=" & SqlNumber(pSecondCd)
            End If
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectedListByTableCode", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Lists pending changes stored under a customer number in Acno, with the operator's AlphaCode,
    ''' ordered by batch and table code, optionally for one operator given by alpha code. The four
    ''' query texts differ only in which branch column is tested and whether the operator filter is
    ''' added. TableDescr is a one-space placeholder column for the caller to fill.
    ''' </summary>
    Public Function GetListForCustomerCorrection(ByVal pCustNo As Integer, ByVal pBranchId As Integer, Optional ByVal pUser As String = "") As DataTable
        Dim sSQL As String
        Try
            ' Branch 9999 moves the branch test from the history row's BranchCode to the
            ' operator's Users.BranchCode, so the result holds changes made by users of that
            ' branch whatever branch the history row is recorded under.
            If pBranchId = 9999 Then
                If pUser = "" Then

                    sSQL = "Select ' ' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrsysDate,U.AlphaCode,C.TableCode,C.fieldcode,c.OldValue,c.NewValue" & _
                           " From ChangeHistory C,Users U Where C.Acno=" & pCustNo & " And U.BranchCode=" & pBranchId & " And C.Authorised=0 And U.Code=C.Operator Order By C.BatchId,C.TableCode"
                Else
                    ' The operator match upper-cases both sides and doubles single quotes, so
                    ' 'abc' and 'ABC' find the same user.
                    sSQL = "Select ' ' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrsysDate,U.AlphaCode,C.TableCode,C.fieldcode,c.OldValue,c.NewValue" & _
                        " From ChangeHistory C,Users U Where C.Acno=" & pCustNo & " And U.BranchCode=" & pBranchId & " And C.Authorised=0 And U.Code=C.Operator and UPPER(u.alphacode) = '" & Replace(pUser.ToUpper, "'", "''") & "' Order By C.BatchId,C.TableCode"
                End If
            Else
                If pUser = "" Then
                    sSQL = "Select ' ' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrsysDate,U.AlphaCode,C.TableCode,C.fieldcode,c.OldValue,c.NewValue" & _
                          " From ChangeHistory C,Users U Where C.Acno=" & pCustNo & " And C.BranchCode=" & pBranchId & " And C.Authorised=0 And U.Code=C.Operator Order By C.BatchId,C.TableCode"
                Else
                    sSQL = "Select ' ' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrsysDate,U.AlphaCode,C.TableCode,C.fieldcode,c.OldValue,c.NewValue" & _
                        " From ChangeHistory C,Users U Where C.Acno=" & pCustNo & " And C.BranchCode=" & pBranchId & " And C.Authorised=0 And U.Code=C.Operator and UPPER(u.alphacode) = '" & Replace(pUser.ToUpper, "'", "''") & "' Order By C.BatchId,C.TableCode"
                End If
            End If
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerCorrection", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns the highest BatchId among pending changes to a table in a branch, narrowed by
    ''' account, first code and second code when supplied, or 0 when nothing matches.
    ''' </summary>
    Public Function GetListForNewRecordByCode(ByVal pBranchId As Integer, ByVal pTableCode As Int16, Optional ByVal pAcno As Object = Nothing, Optional ByVal pFirstCd As Object = Nothing, Optional ByVal pSecondCd As Object = Nothing) As Int32
        Try
            Dim sSql As String
            Dim lgBatchno As Object
            sSql = "Select max(H.BatchId) as  BatchId From ChangeHistory H Where H.Authorised=0 And H.BranchCode=" & pBranchId & " And H.TableCode=" & pTableCode
            If Not IsNothing(pAcno) Then
                sSql = sSql & " And H.Acno=" & SqlNumber(pAcno)
            End If
            If Not IsNothing(pFirstCd) Then
                sSql = sSql & " And H.FirstCode=" & SqlNumber(pFirstCd)
            End If
            If Not IsNothing(pSecondCd) Then
                sSql = sSql & " And H.SecondCode=" & SqlNumber(pSecondCd)
            End If
            lgBatchno = ExecuteScalar(sSql, True)
            ' MAX over no rows yields null; concatenating it with an empty string gives '' whether
            ' ExecuteScalar returns Nothing or DBNull, and Val('') is 0, so the method returns 0
            ' instead of raising. A result such as 1234 passes through as 1234.
            lgBatchno = Val(lgBatchno & "")
            Return CInt(lgBatchno)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectedListByTableCode", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the upper-cased name registered for a table number. DISTINCT collapses the per-field
    ''' rows of TableAndFieldNames to one name; if one number were registered under two names,
    ''' ExecuteScalar would return whichever row came first.
    ''' </summary>
    Public Function GetTableName(ByVal pTableID As Int16) As String
        Try
            Return ExecuteScalar("Select distinct UPPER(TableName) TableName from TableAndFieldNames where TableNumber = " & pTableID, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTableName", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists pending changes to one limit of an account in a branch. The table code is resolved by
    ''' name through GetTableCode on every call, the account number is matched both as Acno and as
    ''' FirstCode, and the limit number as SecondCode. Rows are inner-joined to Users, so changes by
    ''' an operator missing from Users are left out.
    ''' </summary>
    Public Function GetListForLimitCorrection(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pLimitNo As Int16) As DataTable
        Try
            Dim sSQL As String
            Dim piTableId As Int16
            piTableId = GetTableCode("LimitAccount")
            sSQL = "Select ' ' as LimitChange,H.OldDesc,H.NewDesc,H.CorrDate, U.AlphaCode,H.Node,H.BatchId,H.SecondCode,H.AcProcess" & _
                    " From ChangeHistory H,Users U Where U.Code=H.Operator And H.Authorised=0 And H.BranchCode=" & pBranchId & _
                    " And H.TableCode=" & piTableId & " And H.Acno=" & pAcno & " And H.FirstCode=" & pAcno & _
                    " And H.SecondCode=" & pLimitNo

            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForLimitCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending changes to one daily deposit agent in a branch, with the agent code matched
    ''' against FirstCode and the table code resolved by name through GetTableCode.
    ''' </summary>
    Public Function GetListForDailyDepAgentCorr(ByVal pBranchCode As Integer, ByVal pAgentCode As Int16) As DataTable
        Try
            Dim pTableCode As Int16
            pTableCode = GetTableCode("DailyAgent")
            Dim sSQL As String = "Select ' ' as DailyDepositChange,H.OldDesc,H.NewDesc,H.CorrDate, U.AlphaCode,H.Node,H.BatchId,H.SecondCode,H.AcProcess" & _
                                " From ChangeHistory H,Users U Where U.Code=H.Operator And H.Authorised=0 And H.BranchCode=" & pBranchCode & _
                                " And H.TableCode=" & pTableCode & " And H.FirstCode=" & pAgentCode & " And H.BranchCode = " & pBranchCode & _
                                " And (H.Authorised Is Null Or H.Authorised = 0)  "
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDailyDepAgentCorr", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of the history rows of one agent batch in a branch with no
    ''' authorisation filter, so rows at 1 and 9 come back as well as pending ones.
    ''' </summary>
    Public Function GetListForDailyAgentByBatchId(ByVal pBatchId As Int32, ByVal pBranchCode As Integer, ByVal pAgentCode As Integer) As DataTable
        Try
            Dim sSql As String = dbHelper.GetSelectQuery("changeHistory") & " where BranchCode = " & pBranchCode & " and FirstCode = " & pAgentCode & _
                                 " and BatchId = " & pBatchId
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDailyAgentByBatchId", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending changes to the guarantee control record of one guarantee type. FirstCode holds
    ''' the character code of the type's first character, so type 'A' is matched as 65 and any later
    ''' characters are ignored; an empty type string makes Asc raise, which the Catch wraps.
    ''' </summary>
    Public Function GetListForGuaranteeCorr(ByVal pBranchCode As Integer, ByVal pGuaranteeType As String) As DataTable
        Try
            Dim pTableCode As Int16
            pTableCode = GetTableCode("GuaranteeCtrl")
            Dim sSQL As String = "Select ' ' as DailyDepositChange,H.OldDesc,H.NewDesc,H.CorrDate,U.AlphaCode,H.Node,H.BatchId,H.SecondCode,H.AcProcess" & _
                                " From ChangeHistory H,Users U Where U.Code=H.Operator And H.Authorised=0 And H.BranchCode=" & pBranchCode & _
                                " And H.TableCode=" & pTableCode & " And H.FirstCode= " & Asc(pGuaranteeType) & " And H.BranchCode = " & pBranchCode & _
                                " And (H.Authorised Is Null Or H.Authorised = 0)  "
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGuaranteeCorr", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of one batch's rows for a guarantee type, with the branch fixed at 9999
    ''' and FirstCode set to the character code of the type's first character as in
    ''' GetListForGuaranteeCorr. No authorisation filter is applied.
    ''' </summary>
    Public Function GetListForGuarCtrlByBatchId(ByVal pBatchId As Int32, ByVal pGuaranteeType As String) As DataTable
        Try
            Dim sSql As String = dbHelper.GetSelectQuery("changeHistory") & " where BranchCode = " & 9999 & " and BatchId = " & pBatchId & _
                                 " and FirstCode = " & Asc(pGuaranteeType)
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGuarCtrlByBatchId", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds change-report data for lists of branches and tables over a CorrDate range, joined to
    ''' branch name, table name, operator and supervisor alpha codes, and on SQL Server the
    ''' terminal's node address. Options add an account range, a pair of region-date columns, an
    ''' operator range and a menu-rights exception. The Oracle and SQL Server texts are written
    ''' separately and do not apply the same options, so an edit to one must be carried to the other
    ''' on purpose.
    ''' </summary>
    Public Function GetRecordsForTables(ByVal ListOfBranches As String, ByVal ListOfTables As String,
                                        ByVal StartDate As Object, ByVal EndDate As Object, Optional ByVal mShowSecondDate As Boolean = False,
                                       Optional ByVal pFAcno As Double = 0,
                                       Optional ByVal pTAcno As Double = 0, Optional menuRights As Int16 = 0, Optional ByVal mForCustCorr As Boolean = False,
                                       Optional ByVal Fromuser As Int32 = 0, Optional ByVal touser As Int32 = 0, Optional ByVal Fusernm As String = "", Optional ByVal Tousernm As String = "") As DataTable
        Dim sAcSql As String

        Dim strData As New System.Text.StringBuilder

        Try

            strData.Length = 0

            ' Both lists pass through SqlNumberList, which trims each item and rejects any
            ' non-numeric one; an empty list raises ArgumentException because its single empty
            ' item is not a number.
            ListOfBranches = SqlNumberList(ListOfBranches)
            ListOfTables = SqlNumberList(ListOfTables)

            ' Both bounds must be non-zero for the range to apply: 100 and 200 give ' and h.acno
            ' between 100 and 200 '. If either is 0, sAcSql stays Nothing, which concatenates as
            ' an empty string below, so no account range is added.
            If pFAcno <> 0 And pTAcno <> 0 Then
                sAcSql = " and h.acno between " & pFAcno & " and " & pTAcno & " "
            End If


            If DBType = DEConstants.DataBaseTypeEnum.SQLSERVER Then

                strData.Append("select h.*, b.NAME,t.TABLENAME, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha,tr.nodeaddress ")
                If mShowSecondDate = True Then
                    ' With mShowSecondDate each row gets ocorrdate and oEffectivedate looked up in
                    ' RegionDateMst by matching Englishdate; without it both columns are still
                    ' present as empty strings, so consumers see the same column layout either
                    ' way.
                    strData.Append(" , (Select RegionDate From RegionDateMst where Englishdate = CorrDate ) as ocorrdate ")
                    strData.Append(" , (Select RegionDate From RegionDateMst where Englishdate = Effectivedate ) as oEffectivedate ")
                Else
                    strData.Append(" , '' as ocorrdate, '' as oEffectivedate ")
                End If

                ' users u1 is right-joined to changehistory and u2 and terminals are left-joined,
                ' so a history row survives a missing operator, supervisor or terminal. The table
                ' and branch tables are inner-joined through the comma list and WHERE, so rows
                ' whose table code, field code or branch is unregistered drop out.
                strData.Append(" from users u1 right outer join changehistory h on h.operator = u1.code left outer join users u2 on  h.supervisor = u2.code ")
                strData.Append(" left outer join terminals tr on h.node = tr.code ")
                strData.Append(" , TABLEANDFIELDNAMES t, BRANCHMASTER b ")
                strData.Append(" WHERE h.TABLECODE=t.TABLENUMBER AND h.FIELDCODE=t.FIELDNUMBER AND h.BRANCHCODE=b.CODE and")

                strData.Append("  h.branchcode in (")
                strData.Append(ListOfBranches & ") and h.tablecode in (" & ListOfTables & ")")
                ' On SQL Server rows at Authorised 9 are excluded unconditionally, and a null
                ' Authorised also fails <>9 and drops out. Dates are formatted with
                ' SQLDATEFORMAT() into quoted literals, and CDate raises on a StartDate or EndDate
                ' that cannot be read as a date.
                strData.Append(" and h.Authorised<>9 and h.corrdate between '" & CDate(StartDate).ToString(SQLDATEFORMAT()) & "'")
                strData.Append(" and '" & CDate(EndDate).ToString(SQLDATEFORMAT()) & "' ")

                ' Every row needs a non-zero account number, with null counted as 0, and must fall
                ' in the account range when one is set; menuRights 1 exempts table code 595, which
                ' GenerateTableFieldsList registers as Menulist_Net, from both tests.
                If menuRights = 1 Then
                    strData.Append(" And ((h.TABLECODE=595) or (IsNull(h.acno, 0) <> 0  " & sAcSql & "))")
                Else
                    strData.Append(" And IsNull(h.acno, 0) <> 0  " & sAcSql)
                End If

                ' The operator range applies only when both codes are positive, and only in the
                ' SQL Server text; the Oracle text below never filters on operator.
                If (Fromuser > 0 And touser > 0) Then
                    strData.Append(" and h.Operator between " & Fromuser & " and " & touser)
                End If

                strData.Append(" order by h.corrdate, h.branchcode, h.tablecode, h.batchid")

            ElseIf DBType = DEConstants.DataBaseTypeEnum.ORACLE Then

                strData.Append("select h.*, b.NAME,t.TABLENAME, u1.alphacode as OPRAlpha, u2.alphacode as SPRAlpha")

                If mShowSecondDate = True Then
                    strData.Append(" , (Select RegionDate From RegionDateMst where Englishdate = CorrDate ) as ocorrdate ")
                    strData.Append(" , (Select RegionDate From RegionDateMst where Englishdate = Effectivedate ) as oEffectivedate ")
                Else
                    strData.Append(" , '' as ocorrdate, '' as oEffectivedate ")
                End If

                ' The Oracle text uses (+) outer joins for operator and supervisor only, has no
                ' terminal join and so no nodeaddress column, and formats dates through
                ' GetDateStringForSQL.
                strData.Append(" from changehistory h, TABLEANDFIELDNAMES t, BRANCHMASTER b, users u1, users u2 " & _
                                 " WHERE h.TABLECODE=t.TABLENUMBER AND h.FIELDCODE=t.FIELDNUMBER AND h.BRANCHCODE=b.CODE and " & _
                                 " h.operator = u1.code (+) and h.supervisor = u2.code (+) " & _
                                 "  and h.branchcode in (" & ListOfBranches & ") " & _
                                "  and h.tablecode in (" & ListOfTables & ") " & _
                                "  and h.corrdate between '" & GetDateStringForSQL(CDate(StartDate)) & "' and '" & GetDateStringForSQL(CDate(EndDate)) & "' ")

                If menuRights = 1 Then
                    strData.Append(" And ((h.TABLECODE=595) or (nvl(h.acno, 0) <> 0  " & sAcSql & "))")
                Else
                    strData.Append(" And nvl(h.acno, 0) <> 0  " & sAcSql)
                End If

                ' On Oracle, mForCustCorr True keeps rows at Authorised 9; otherwise they are
                ' excluded as in the SQL Server text, which ignores mForCustCorr.
                If mForCustCorr = True Then

                Else
                    strData.Append(" and h.Authorised<>9 ")
                End If

                strData.Append(" order by h.corrdate, h.branchcode, h.tablecode, h.batchid  ")

            End If

            Return OpenDataTable(strData.ToString(), TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForTables", gModuleName)
        Finally

            strData = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Lists pending changes for one user code stored in Acno under the fixed table code 175, the
    ''' code GenerateTableFieldsList assigns to Users, newest batch first.
    ''' </summary>
    Public Function GetListForUserCorrection(ByVal pUserCode As Int16, ByVal pBranchId As Integer) As DataTable
        Try
            Return OpenDataTable("Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrDate,U.AlphaCode,C.TableCode From ChangeHistory C,Users U Where C.BranchCode=" & pBranchId & " and C.Acno=" & pUserCode & " And C.Authorised=0 And U.Code=C.Operator and C.TableCode=" & 175 & " Order By C.BatchId Desc", TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUserCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Like GetListForLimitCorrection but for a guarantee issue: the account number as both Acno
    ''' and FirstCode, the guarantee number as SecondCode, and rows with AcProcess equal to 1 left
    ''' out. In SQL, AcProcess&lt;&gt;1 is not true for a null AcProcess, so pending rows with no
    ''' AcProcess are left out as well.
    ''' </summary>
    Public Function GetListForGuaranteeIssueCorrection(ByVal pBranchId As Integer, ByVal pAcno As Double, ByVal pGuaranteeNo As Int16) As DataTable
        Try
            Dim sSQL As String
            Dim piTableId As Int16
            piTableId = GetTableCode("GuaranteeIssue")
            sSQL = "Select '' as LimitChange,H.OldDesc,H.NewDesc,H.CorrDate,U.AlphaCode,H.Node,H.BatchId,H.SecondCode,H.AcProcess" & _
                    " From ChangeHistory H,Users U Where U.Code=H.Operator And H.Authorised=0 And H.BranchCode=" & pBranchId & _
                    " And H.TableCode=" & piTableId & " And H.Acno=" & pAcno & " And H.FirstCode=" & pAcno & _
                    " And H.SecondCode=" & pGuaranteeNo & " And H.AcProcess<>1"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForGuaranteeIssueCorrection", gModuleName)
        End Try
    End Function
    Public Function GetListForLockerMstCorrection(ByVal pBranchId As Integer, ByVal pLockerType As String, ByVal pLockerNo As Int16) As DataTable
        Try
            Dim sSQL As String
            Dim piTableId As Int16
            piTableId = GetTableCode("Locker")
            ' Lists pending field-level changes to one locker with field names from
            ' TableAndFieldNames, ordered by batch. The locker type becomes a number through
            ' ConvertAPP and Val: type 'A' becomes '65' and matches FirstCode 65, while a type
            ' starting with a digit is turned back into characters, so '6566' becomes 'AB', whose
            ' Val is 0. The locker number is matched as SecondCode.
            sSQL = "Select H.BatchId,T.FieldName,H.OldValue,H.NewValue,H.CorrDate,U.AlphaCode,H.Node,H.SecondCode,H.DepositNumber" & _
                   " From ChangeHistory H,Users U , TableAndFieldNames T Where U.Code=H.Operator And H.Authorised=0 And T.TableNumber = H.TableCode" & _
                   " And T.FieldNumber = H.FieldCode And H.BranchCode=" & pBranchId & _
                    " And H.TableCode=" & piTableId & " And H.FirstCode=" & Val(ConvertAPP(pLockerType)) & _
                    " And H.SecondCode=" & pLockerNo & " And (H.Authorised Is Null Or H.Authorised = 0) " & _
                           "Order By H.BatchId "
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForLockerMstCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Converts between characters and their character codes in either direction, chosen by whether
    ''' the trimmed value starts with a digit. Text starting with a non-digit becomes the
    ''' concatenated decimal codes of its characters: 'AB' gives '6566'. Text starting with a digit
    ''' is read in two-digit pairs, each turned back into a character: '6566' gives 'AB'.
    ''' </summary>
    Public Function ConvertAPP(ByVal pConValue As Object) As String
        Dim i As Int16
        Dim blnIsNum As Boolean
        Dim lgStr As String = ""
        Try
            ' The choice rests on the first character only, so 'A1' takes the character path and
            ' yields '6549', and an empty value takes that path too and returns an empty string.
            blnIsNum = IsNumeric(Mid(Trim(pConValue), 1, 1))
            pConValue = Trim(pConValue)
            If blnIsNum = False Then
                For i = 1 To Len(Trim(pConValue))
                    lgStr = lgStr & Asc(Mid(pConValue, i, 1))
                Next
            Else
                ' With an odd length the last piece is a single digit: '656' gives 'A' followed by
                ' the character whose code is 6.
                For i = 1 To Len(Trim(pConValue)) Step 2
                    lgStr = lgStr & Chr(Mid(pConValue, i, 2))
                Next
            End If
            Return lgStr

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ConvertAPP", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Builds a change report for a branch over a CorrDate range and a list of table codes, with
    ''' field name, account type alpha code, account name and operator and supervisor alpha codes.
    ''' mCode picks the filters: 1 or less applies both the account range and the branch test, 2 and
    ''' values above 3 apply only the branch test, and 3 applies neither. pOrder 0 sorts by account
    ''' first, 1 by date first, and any other value by table and field first.
    ''' </summary>
    Public Function GetChangeHistory(ByVal pBranchId As Integer, ByVal pTableCode As String, ByVal pFromAcno As Double, ByVal pToAcno As Double, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pOrder As Integer, Optional mCode As Int16 = 0) As DataTable

        Dim strData As New System.Text.StringBuilder

        Try
            ' The table list is vetted by SqlNumberList, so an empty or non-numeric list raises
            ' ArgumentException before any query text is built.
            pTableCode = SqlNumberList(pTableCode)

            If DBType = DEConstants.DataBaseTypeEnum.ORACLE Then

                strData.Append("Select tf.fieldname as FieldName, t.alphacode, h.acno as acn, h.oldvalue, h.newvalue, h.corrdate as Corrdate, ")
                strData.Append(" nvl((Select Alphacode From Users where Code = h.Operator),'') Operator,nvl((Select Alphacode From Users where Code = h.Supervisor),'') Supervisor,")
                strData.Append(" h.DepositNumber, a.Name ,h.tablecode, h.fieldcode  from ChangeHistory h left outer join accounts a on a.acno = h.acno left outer join accounttype t on a.actype = t.code  ")
                strData.Append(" left outer join TableAndFieldNames tf on h.tablecode =tf.tablenumber and h.fieldcode = tf.fieldnumber where  ")

                If mCode <= 1 Then
                    strData.Append(" h.acno between  " & pFromAcno & " and " & pToAcno & " and ")
                End If

                strData.Append(" h.corrdate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' ")

                strData.Append(" and h.tablecode in( " & pTableCode & ")")

                If mCode <> 3 Then
                    ' The branch test reads the joined account's branchcode, so when it applies,
                    ' history rows without a matching account have null there and drop out despite
                    ' the left outer join.
                    strData.Append(" and a.branchcode = " & pBranchId)
                End If

                ' The second half of the UNION ALL repeats the query but joins accounts on
                ' CustomerNumber instead of acno, so rows whose Acno holds a customer number also
                ' pick up a name. A customer number shared by three accounts yields three rows
                ' from this half, and a number that matches both ways appears in both halves.
                strData.Append(" Union ALL Select tf.fieldname as FieldName, t.alphacode, h.acno as acn, h.oldvalue, h.newvalue, h.corrdate as Corrdate, ")
                strData.Append(" nvl((Select Alphacode From Users where Code = h.Operator),'') Operator, nvl((Select Alphacode From Users where Code = h.Supervisor),'') Supervisor,")
                strData.Append(" h.DepositNumber, a.Name ,h.tablecode, h.fieldcode  from ChangeHistory h left outer join accounts a on a.CustomerNumber = h.acno left outer join accounttype t on a.actype = t.code  ")
                strData.Append(" left outer join TableAndFieldNames tf on h.tablecode =tf.tablenumber and h.fieldcode = tf.fieldnumber where  ")

                If mCode <= 1 Then
                    strData.Append(" h.acno between  " & pFromAcno & " and " & pToAcno & " and ")
                End If

                strData.Append(" h.corrdate between '" & GetDateStringForSQL(pFromDate) & "' and '" & GetDateStringForSQL(pToDate) & "' and ")

                strData.Append(" h.tablecode in( " & pTableCode & ")")

                If mCode <> 3 Then
                    strData.Append(" and a.branchcode = " & pBranchId)
                End If

                strData.Append(" and h.tablecode in( " & pTableCode & ")")

                ' ORDER BY after a UNION must use the output column names, hence acn and CorrDate
                ' here where the SQL Server text uses h. columns.
                If pOrder = 0 Then
                    strData.Append(" Order by acn,tablecode, fieldcode ,CorrDate ")
                ElseIf pOrder = 1 Then
                    strData.Append(" Order by CorrDate,acn, tablecode, fieldcode ")
                Else
                    strData.Append(" Order by tablecode, fieldcode, acn, CorrDate ")
                End If

            Else

                ' The SQL Server text has no customer-number half and uses the name = expression
                ' alias form for Operator and Supervisor.
                strData.Append("Select tf.fieldname as FieldName, t.alphacode, h.acno as acn, h.oldvalue, h.newvalue, h.corrdate as Corrdate, ")
                strData.Append(" Operator = isnull((Select Alphacode From Users where Code = h.Operator),''), Supervisor = isnull((Select Alphacode From Users where Code = h.Supervisor),''),")
                strData.Append(" h.DepositNumber, a.Name ,h.tablecode, h.fieldcode  from ChangeHistory h left outer join accounts a on a.acno = h.acno left outer join accounttype t on a.actype = t.code  ")
                strData.Append(" left outer join TableAndFieldNames tf on h.tablecode =tf.tablenumber and h.fieldcode = tf.fieldnumber where  ")

                If mCode <= 1 Then
                    strData.Append(" h.acno between  " & pFromAcno & " and " & pToAcno & " and ")
                End If

                strData.Append(" h.corrdate between '" & pFromDate.ToString(SQLDATEFORMAT()) & "' and '" & pToDate.ToString(SQLDATEFORMAT()) & "' and h.tablecode in( " & pTableCode & ") ")

                If mCode <> 3 Then
                    strData.Append(" and a.branchcode = " & pBranchId)
                End If

                If pOrder = 0 Then
                    strData.Append(" Order by h.acno,h.tablecode, h.fieldcode ,h.CorrDate ")
                ElseIf pOrder = 1 Then
                    strData.Append(" Order by h.CorrDate,h.acno, h.tablecode, h.fieldcode ")
                Else
                    strData.Append(" Order by h.tablecode, h.fieldcode, h.acno, h.CorrDate ")
                End If
            End If
            Return OpenDataTable(strData.ToString())

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeHistorytableList", gModuleName)
        Finally
            strData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists every table number that occurs in ChangeHistory with its trimmed, upper-cased name;
    ''' DISTINCT collapses the one-row-per-field layout of TableAndFieldNames to one row per table.
    ''' </summary>
    Public Function GetChangeHistorytableList() As DataTable
        Try
            Dim strData As String = " Select distinct UPPER(ltrim(rtrim(tablename))) as tablename, TableNumber  from TableAndFieldNames where tablenumber in (Select distinct  tablecode from changehistory) order by tablename"

            Return OpenDataTable(strData)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeHistorytableList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same list restricted to a fixed set of nine table numbers, which are also the first nine
    ''' members of the mCode 3 set in GetChangeHistoryTableListForReport. Presence in ChangeHistory
    ''' is not checked here, so a listed table appears even with no recorded changes.
    ''' </summary>
    Public Function GetChangeHistorytableListConditionWise() As DataTable
        Try
            Dim strData As String = " Select distinct UPPER(ltrim(rtrim(tablename))) as tablename, TableNumber  from TableAndFieldNames where tablenumber in (9,43,30,10,316,315,79,33,34) order by tablename"

            Return OpenDataTable(strData)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeHistorytableListConditionWise", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Splits tables that have history into report groups by mCode: 2 gives the four numbers 102,
    ''' 444, 111 and 112, 3 gives a fixed fourteen, and 1 gives every other table, since its
    ''' exclusion list is exactly those eighteen numbers. Any other mCode lists all tables with
    ''' history. Keep the three lists in step when moving a table between groups, or the groups will
    ''' overlap or leave gaps.
    ''' </summary>
    Public Function GetChangeHistoryTableListForReport(ByVal mCode As Int16) As DataTable
        Try
            Dim strSql As String

            If mCode = 1 Then
                strSql = " Select distinct UPPER(ltrim(rtrim(tablename))) as tablename, TableNumber  from TableAndFieldNames where tablenumber in (Select distinct  tablecode from changehistory) and tablenumber not in(9,43,30,10,316,315,79,33,34,50,8,64,67,100,102,444,111,112) order by tablename"
            ElseIf mCode = 2 Then
                strSql = " Select distinct UPPER(ltrim(rtrim(tablename))) as tablename, TableNumber  from TableAndFieldNames where tablenumber in (Select distinct  tablecode from changehistory) and tablenumber  in(102,444,111,112) order by tablename"
            ElseIf mCode = 3 Then
                strSql = " Select distinct UPPER(ltrim(rtrim(tablename))) as tablename, TableNumber  from TableAndFieldNames where tablenumber in (Select distinct  tablecode from changehistory) and tablenumber  in(9,43,30,10,316,315,79,33,34,50,8,64,67,100) order by tablename"
            Else
                strSql = " Select distinct UPPER(ltrim(rtrim(tablename))) as tablename, TableNumber  from TableAndFieldNames where tablenumber in (Select distinct  tablecode from changehistory) order by tablename"
            End If

            Return OpenDataTable(strSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeHistorytableListConditionWise", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists pending changes for one customer number under the table code that GetTableCode
    ''' resolves for CustomerPISDetails in one branch, ordered by batch.
    ''' </summary>
    Public Function GetListForCustomerPISCurrection(ByVal pCustNo As Integer, ByVal pBranchId As Integer) As DataTable
        Try
            Dim piTableCode As Int16
            piTableCode = GetTableCode("CustomerPISDetails")
            Dim sSQL As String = " Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrsysDate,U.AlphaCode,C.TableCode From ChangeHistory C,Users U Where C.BranchCode=" & pBranchId & " and TableCode = " & piTableCode & _
                                 " and C.Acno=" & pCustNo & " And C.Authorised=0 And U.Code=C.Operator " & _
                                 " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCustomerPISCurrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending changes to one terminal in a branch, matched on FirstCode, under the table
    ''' code resolved for terminals.
    ''' </summary>
    Public Function GetListForTerminalCorrection(ByVal intTerminalNumber As Integer, ByVal pBranchId As Integer) As DataTable
        Try
            Dim piTableCode As Int16
            piTableCode = GetTableCode("terminals")
            Dim sSQL As String = " Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrsysDate,U.AlphaCode,C.TableCode From ChangeHistory C,Users U Where C.BranchCode=" & pBranchId & " and TableCode = " & piTableCode & _
                                 " and C.firstcode=" & intTerminalNumber & " And C.Authorised=0 And U.Code=C.Operator " & _
                                 " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTerminalCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending changes to one pension record across all branches. The PPO number is trimmed
    ''' and upper-cased and turned into the record's Auto number by dPensionMaster.GetAutoNo, which
    ''' is then matched as FirstCode. The left join keeps rows whose operator is not in Users, and
    ''' rows come in FieldCode order.
    ''' </summary>
    Public Function GetListForPensionAcCorrection(ByVal PPONo As String) As DataTable
        Try
            Dim piTableCode As Int16
            piTableCode = GetTableCode("PensionMaster")
            Dim pAuto As Int64
            Dim objPensionMaster As New dPensionMaster

            pAuto = objPensionMaster.GetAutoNo(PPONo.Trim.ToUpper)

            Dim sSQL As String = " SELECT C.*,U.AlphaCode FROM ChangeHistory C " & _
                               " LEFT OUTER JOIN Users U ON U.Code=C.Operator " & _
                               " WHERE TableCode = " & piTableCode & " and C.FirstCode=" & pAuto & _
                                " AND C.Authorised=0 ORDER BY c.FieldCode "

            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPensionAcCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same as GetListForPensionAcCorrection for DPClientMaster, except that the caller passes the
    ''' Auto number directly.
    ''' </summary>
    Public Function GetListForDPClientMasterCorrection(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim piTableCode As Int16
            piTableCode = GetTableCode("DPClientMaster")
            Dim sSQL As String = " SELECT C.*,U.AlphaCode FROM ChangeHistory C " & _
                                 " LEFT OUTER JOIN Users U ON U.Code=C.Operator " & _
                                 " WHERE TableCode = " & piTableCode & " and C.FirstCode=" & pAutoNo & _
                                 " AND C.Authorised=0  ORDER BY c.FieldCode "

            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDPClientMasterCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending changes for one number stored in Acno under the fixed table code 450, ordered
    ''' by batch. GetListForCMSAgentCityCorrection and GetListForTellerCashCorrection run the same
    ''' query with codes 451 and 449, and GetListForCorrection takes the code as an argument.
    ''' </summary>
    Public Function GetListForCMSAgentCorrection(ByVal pAcno As Integer) As DataTable
        Try
            Dim sSQL As String = "Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrDate,U.AlphaCode,C.TableCode" & _
                               " From ChangeHistory C,Users U" & _
                               " Where c.tablecode = 450 and C.Acno=" & pAcno & " And C.Authorised=0 And U.Code=C.Operator" & _
                               " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCMSAgentCorrection", gModuleName)
        End Try
    End Function
    Public Function GetListForCMSAgentCityCorrection(ByVal pAcno As Integer) As DataTable
        Try
            Dim sSQL As String = "Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrDate,U.AlphaCode,C.TableCode" & _
                               " From ChangeHistory C,Users U" & _
                               " Where c.tablecode = 451 and C.Acno=" & pAcno & "  And C.Authorised=0 And U.Code=C.Operator" & _
                               " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCMSAgentCityCorrection", gModuleName)
        End Try
    End Function
    Public Function GetListForTellerCashCorrection(ByVal pAcno As Double) As DataTable
        Try
            Dim sSQL As String = "Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrDate,U.AlphaCode,C.TableCode" & _
                               " From ChangeHistory C,Users U" & _
                               " Where c.tablecode = 449 and C.Acno=" & pAcno & "  And C.Authorised=0 And U.Code=C.Operator " & _
                               " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForTellerCashCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' General form of the fixed-code lists above for any table code, also returning FieldCode,
    ''' OldValue and NewValue so the caller can act on individual fields.
    ''' </summary>
    Public Function GetListForCorrection(ByVal pAcno As Double, ByVal pTableCode As Integer) As DataTable
        Try
            Dim sSQL As String
            sSQL = "Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrDate,U.AlphaCode,C.TableCode,C.FieldCode,c.OldValue,C.NewValue" & _
                   " From ChangeHistory C,Users U" & _
                   " Where c.tablecode = " & pTableCode & " and C.Acno=" & pAcno & " And C.Authorised=0 And U.Code=C.Operator" & _
                   " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCorrection", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same as GetListForCorrection but matched on FirstCode instead of Acno, and without the
    ''' field-level columns.
    ''' </summary>
    Public Function GetListForCorrectionByFirstCode(ByVal pFirstCode As Integer, ByVal pTableCode As Integer) As DataTable
        Try
            Dim sSQL As String
            sSQL = "Select '' As TableDescr,C.BatchId,C.OldDesc,C.NewDesc,C.CorrDate,U.AlphaCode,C.TableCode" & _
                   " From ChangeHistory C,Users U" & _
                   " Where c.tablecode = " & pTableCode & " and C.FirstCode=" & pFirstCode & " And C.Authorised=0 And U.Code=C.Operator" & _
                   " Order By C.BatchId,C.TableCode"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForCorrectionByFirstCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Lists tables of TableType 2, the tabletype GenerateTableFieldsList gives to tablelist
    ''' entries of type 'P'; rows are distinct per number and name.
    ''' </summary>
    Public Function GetListOfTableName() As DataTable
        Try
            Dim sSQL As String = "Select Distinct TableNumber, TableName From TableAndFieldNames Where TableType = 2 order by tablename"
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfTableName", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns unverified changes, VerifyStatus null or 0, over a CorrDate range for tables of
    ''' TableType 2, with operator alpha code and table name, newest batch first. iTableCode -1
    ''' means all such tables. shOprSelection 1 excludes changes by iOperator, 2 keeps only them,
    ''' and any other value ignores the operator.
    ''' </summary>
    Public Function GetListOfChangeHistoryData(ByVal iTableCode As Integer, ByVal sDate As Object, ByVal eDate As Object, _
                                               ByVal iOperator As Integer, ByVal shOprSelection As Int16) As DataTable
        Dim sSql As String = String.Empty
        Dim AddSql As String = String.Empty
        Try
            If iTableCode <> -1 Then
                AddSql = " And TableCode = " & iTableCode
            End If

            If shOprSelection = 1 Then
                ' A null Operator counts as 0 in both tests, so with iOperator 5 and
                ' shOprSelection 1 rows without an operator are kept.
                AddSql = AddSql & " And " & GetIsNullForSQL() & "(Operator,0) <> " & iOperator
            ElseIf shOprSelection = 2 Then
                AddSql = AddSql & " And " & GetIsNullForSQL() & "(Operator,0) = " & iOperator
            End If

            If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The derived table groups TableAndFieldNames by number and name so its
                ' one-row-per-field layout does not repeat each history row once per field of its
                ' table. The left join to users keeps rows with an unknown operator.
                sSql = " Select ch.Auto, ch.OldDesc, ch.NewDesc,ch.operator,ch.corrdate,ch.CorrsysDate,ch.BatchId,ch.FirstCode,ch.SecondCode,ch.acno,u.alphacode,tn.tablename,ch.EffectiveDate " & _
                       " From ChangeHistory ch left outer join users u on ch.Operator=u.code " & _
                       " inner join (select TableNumber,tablename from tableandfieldnames where tabletype=2 group by TableNumber,tablename) tn on ch.Tablecode=tn.TableNumber " & _
                       " Where isnull(ch.VerifyStatus, 0) = 0 " & AddSql & _
                       " And ch.CorrDate Between '" & GetDateStringForSQL(CDate(sDate)) & "' And '" & GetDateStringForSQL(CDate(eDate)) & "' order by ch.BatchId desc,ch.auto "
            ElseIf Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = " Select ch.Auto, ch.OldDesc, ch.NewDesc,ch.operator,ch.corrdate,ch.CorrsysDate,ch.BatchId,ch.FirstCode,ch.SecondCode,ch.acno,u.alphacode,tn.tablename,ch.EffectiveDate " & _
                       " From ChangeHistory ch left outer join users u on ch.Operator=u.code " & _
                       " inner join (select TableNumber,tablename from tableandfieldnames where tabletype=2 group by TableNumber,tablename) tn on ch.Tablecode=tn.TableNumber " & _
                       " Where nvl(ch.VerifyStatus, 0) = 0 " & AddSql & _
                       " And ch.CorrDate Between '" & GetDateStringForSQL(CDate(sDate)) & "' And '" & GetDateStringForSQL(CDate(eDate)) & "' order by ch.BatchId desc,ch.auto "
            End If
            Return OpenDataTable(sSql, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfChangeHistoryData", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Records a verification decision on one history row identified by Auto: verifier, status,
    ''' date and remarks, with single quotes in the remarks doubled; iVarifyDate must be readable by
    ''' CDate or the call raises. A non-zero status takes the row out of GetListOfChangeHistoryData,
    ''' which lists status 0 or null, and a status above 0 puts it into
    ''' GetChangeHistoryVarificationReport. The return value is whatever ExecuteQuery returns.
    ''' </summary>
    Public Function UpdateRecordForChangeHistoryVarification(ByVal iAuto As Int64, ByVal iVarifyBy As Integer, ByVal iVarifyStatus As Int16, ByVal iVarifyDate As Object, ByVal iRemarks As String) As Object
        Dim sSql As String
        Dim ilngUndoItemCount As Object
        Try
            sSql = " Update ChangeHistory  Set VerifyBy = " & iVarifyBy & ", VerifyStatus = " & iVarifyStatus & ","
            sSql = sSql & " VerifyDate = '" & GetDateStringForSQL(CDate(iVarifyDate)) & "', VerifyRemarks = '" & Replace(iRemarks, "'", "''") & "'"
            sSql = sSql & " Where Auto = " & iAuto
            ilngUndoItemCount = ExecuteQuery(sSql)
            Return ilngUndoItemCount
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRecordForChangeHistoryVarification", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reports whether any pending change exists for an account and deposit number, optionally only
    ''' under tables named pTableName. The name comparison is exact, not upper-cased as in
    ''' GetTableCode, so on Oracle the case must match the stored name.
    ''' </summary>
    Public Function IsCorrectionAuthoPending(ByVal pAcNo As Int64, ByVal pDepNo As Int16, ByVal pTableName As String) As Boolean
        Dim lgCorrPendingCount As Object
        Dim sSql As String
        Try
            sSql = "select Count(BatchId) from ChangeHistory where Acno=" & pAcNo & " and DepositNumber=" & pDepNo & " and Authorised = 0 "
            If (pTableName & "").Trim <> "" Then
                sSql = sSql & " and TableCode in (select tablenumber from TableAndFieldNames where TableName='" & Replace(pTableName, "'", "''") & "' group by tablenumber)"
            End If
            lgCorrPendingCount = ExecuteScalar(sSql)
            ' The count is turned into a number through Val of its text, so a null or missing
            ' result reads as 0 and gives False, while a count of 3 gives True.
            lgCorrPendingCount = Val(lgCorrPendingCount & "")
            If lgCorrPendingCount > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCorrectionAuthoPending", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists pending batches per account and deposit in a branch with the account name and operator
    ''' alpha code, optionally limited to tables named pTableName. Grouping on every selected column
    ''' gives one row per batch, account, deposit and operator however many fields the batch
    ''' changed, and the inner join with Accounts drops rows whose Acno has no account.
    ''' </summary>
    Public Function GetCorrectionAuthoPending(ByVal pBranchCode As Integer, ByVal pTableName As String) As DataTable
        Dim sSql As String
        Try
            sSql = "select h.BatchId,h.AcNo,h.DepositNumber,a.Name,u.AlphaCode,h.operator " & _
                        " from Accounts A, ChangeHistory h left outer join users u on h.operator=u.code " & _
                        " where h.branchcode=" & pBranchCode & " and a.acno=h.acno and h.Authorised = 0 "
            If (pTableName & "").Trim <> "" Then
                sSql = sSql & " and h.TableCode in (select tablenumber from TableAndFieldNames where TableName='" & Replace(pTableName, "'", "''") & "' group by tablenumber)"
            End If
            sSql = sSql & " group by h.BatchId,h.AcNo,h.DepositNumber,a.Name,u.AlphaCode,h.operator "
            Return OpenDataTable(sSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionAuthoPending", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the table registry this class reads. It creates tablelist if missing, empties it,
    ''' inserts a fixed list of codes, names and type letters, and then replaces all of
    ''' tableandfieldnames with one row per column of each listed table found in the database
    ''' catalog. ChangeHistory stores these numbers rather than names, so changing a code or the
    ''' column order of a listed table changes what existing history rows refer to.
    ''' </summary>
    Public Function GenerateTableFieldsList() As Boolean
        Try
            Dim dtTable As DataTable
            ' The two CREATE texts differ only in the code column type, Number(6) on Oracle and
            ' smallint elsewhere, and smallint caps codes at 32767.
            If CheckTableExists("tablelist") = False Then
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ExecuteQuery("create table tablelist (code Number(6),TableName varchar(50),type char(1),constraint pk_tablelist primary key (code))")
                Else
                    ExecuteQuery("create table tablelist (code smallint,TableName varchar(50),type char(1),constraint pk_tablelist primary key (code))")
                End If
            End If
            ' This method opens no transaction, so each statement commits on its own terms; an
            ' error part way leaves tablelist partly filled, and rerunning the method starts over
            ' from this truncate.
            ExecuteQuery("Truncate Table tablelist")
            ' Codes become TableNumber values in tableandfieldnames. The type letter sets
            ' tabletype below: 'P' maps to 2, 'S' to 3, and any other letter, such as 'M' or 'T',
            ' to 1.
            ExecuteQuery("insert into tableList values (1,'AccessLog','T')")
            ExecuteQuery("insert into tableList values (2,'AccountCodes','M')")
            ' Code 3 is the fixed table code fSetIncrPLrRate filters on.
            ExecuteQuery("insert into tableList values (3,'AccountMaster','M')")
            ExecuteQuery("insert into tableList values (4,'Accounts','M')")
            ExecuteQuery("insert into tableList values (5,'AccountStatus','S')")
            ExecuteQuery("insert into tableList values (7,'AccountType','P')")
            ExecuteQuery("insert into tableList values (8,'AccountTypeBranchParameters','P')")
            ExecuteQuery("insert into tableList values (9,'AdvanceCheques','T')")
            ExecuteQuery("insert into tableList values (11,'Authority','S')")
            ExecuteQuery("insert into tableList values (12,'Balances','M')")
            ExecuteQuery("insert into tableList values (13,'BankMaster','P')")
            ExecuteQuery("insert into tableList values (14,'BankParameters','P')")
            ExecuteQuery("insert into tableList values (15,'BillsControl','P')")
            ExecuteQuery("insert into tableList values (16,'billscontrolbranch','P')")
            ExecuteQuery("insert into tableList values (17,'BillsGenCtrl','P')")
            ExecuteQuery("insert into tableList values (18,'BillsLimit','M')")
            ExecuteQuery("insert into tableList values (19,'BorrowerMaster','M')")
            ExecuteQuery("insert into tableList values (20,'BranchMaster','P')")
            ExecuteQuery("insert into tableList values (21,'BranchRunningNumbers','P')")
            ExecuteQuery("insert into tableList values (22,'BuyerLimit','M')")
            ExecuteQuery("insert into tableList values (23,'BuyerMaster','M')")
            ExecuteQuery("insert into tableList values (24,'Calender','P')")
            ExecuteQuery("insert into tableList values (25,'Cashier','M')")
            ExecuteQuery("insert into tableList values (26,'CashierTransactions','T')")
            ExecuteQuery("insert into tableList values (27,'Category','P')")
            ExecuteQuery("insert into tableList values (28,'changehistory','T')")
            ExecuteQuery("insert into tableList values (29,'ChargesDetails','P')")
            ExecuteQuery("insert into tableList values (30,'ChargesHeader','P')")
            ExecuteQuery("insert into tableList values (31,'ChargesPattern','P')")
            ExecuteQuery("insert into tableList values (32,'ChequeBook','M')")
            ExecuteQuery("insert into tableList values (33,'ChequeBookStockMaster','M')")
            ExecuteQuery("insert into tableList values (34,'ChequeBookStockTrns','T')")
            ExecuteQuery("insert into tableList values (35,'ChequePaid','T')")
            ExecuteQuery("insert into tableList values (36,'Cities','P')")
            ExecuteQuery("insert into tableList values (37,'Classification','S')")
            ExecuteQuery("insert into tableList values (38,'ClearingBanks','P')")
            ExecuteQuery("insert into tableList values (39,'ClearingBranches','P')")
            ExecuteQuery("insert into tableList values (40,'clearingcontrol','P')")
            ExecuteQuery("insert into tableList values (41,'clearingcontrolBranch','P')")
            ExecuteQuery("insert into tableList values (42,'ClearingTransactions','T')")
            ExecuteQuery("insert into tableList values (43,'Commission','P')")
            ExecuteQuery("insert into tableList values (44,'Company','M')")
            ExecuteQuery("insert into tableList values (45,'Constitution','S')")
            ExecuteQuery("insert into tableList values (46,'COTMaster','M')")
            ExecuteQuery("insert into tableList values (47,'Country','S')")
            ExecuteQuery("insert into tableList values (48,'CreditInterestIndicator','P')")
            ExecuteQuery("insert into tableList values (49,'Currency','P')")
            ExecuteQuery("insert into tableList values (50,'Customer','M')")
            ExecuteQuery("insert into tableList values (51,'Dailytransactions','T')")
            ExecuteQuery("insert into tableList values (52,'DDPaid','T')")
            ExecuteQuery("insert into tableList values (53,'DDStock','T')")
            ExecuteQuery("insert into tableList values (54,'DebitInterestIndicator','S')")
            ExecuteQuery("insert into tableList values (55,'DepositMaster','M')")
            ExecuteQuery("insert into tableList values (56,'DepositSource','S')")
            ExecuteQuery("insert into tableList values (57,'DepositTransactions','T')")
            ExecuteQuery("insert into tableList values (58,'DICGC','S')")
            ExecuteQuery("insert into tableList values (59,'DisHonour','S')")
            ExecuteQuery("insert into tableList values (60,'DocumentTypeMaster','S')")
            ExecuteQuery("insert into tableList values (61,'DraftLost','T')")
            ExecuteQuery("insert into tableList values (63,'FDInterestRate','P')")
            ExecuteQuery("insert into tableList values (64,'FDRatePattern','P')")
            ExecuteQuery("insert into tableList values (65,'FileMaster','S')")
            ExecuteQuery("insert into tableList values (66,'FreezingInd','S')")
            ExecuteQuery("insert into tableList values (67,'FunctionNames','M')")
            ExecuteQuery("insert into tableList values (68,'Functions','M')")
            ExecuteQuery("insert into tableList values (69,'GeneralLedger','M')")
            ExecuteQuery("insert into tableList values (70,'GLPL','M')")
            ExecuteQuery("insert into tableList values (72,'GovernmentHead','S')")
            ExecuteQuery("insert into tableList values (73,'GovernmentSubHead','S')")
            ExecuteQuery("insert into tableList values (74,'GovtGuarantee','T')")
            ExecuteQuery("insert into tableList values (75,'GroupMaster','S')")
            ExecuteQuery("insert into tableList values (76,'Guardian','M')")
            ExecuteQuery("insert into tableList values (77,'Health','S')")
            ExecuteQuery("insert into tableList values (78,'Holiday','P')")
            ExecuteQuery("insert into tableList values (79,'ibc','T')")
            ExecuteQuery("insert into tableList values (80,'IBIT','T')")
            ExecuteQuery("insert into tableList values (81,'IBITDetails','T')")
            ExecuteQuery("insert into tableList values (82,'icc','T')")
            ExecuteQuery("insert into tableList values (83,'iccreceive','T')")
            ExecuteQuery("insert into tableList values (84,'IncomeTax','P')")
            ExecuteQuery("insert into tableList values (85,'Industry','S')")
            ExecuteQuery("insert into tableList values (86,'InsuranceCompanyMaster','M')")
            ExecuteQuery("insert into tableList values (87,'InsuranceMaster','M')")
            ExecuteQuery("insert into tableList values (88,'InsuranceMasterEntry','M')")
            ExecuteQuery("insert into tableList values (89,'InsuranceSlabDtl','M')")
            ExecuteQuery("insert into tableList values (90,'InsuranceSlabDtlEntry','M')")
            ExecuteQuery("insert into tableList values (91,'InterestPaymentDetail','T')")
            ExecuteQuery("insert into tableList values (92,'Introducer','M')")
            ExecuteQuery("insert into tableList values (93,'JointNames','M')")
            ExecuteQuery("insert into tableList values (94,'LevelDesc','M')")
            ExecuteQuery("insert into tableList values (95,'Lien','M')")
            ' Code 96 is the fixed table code that fSetInsDates, fSetDocDates, fSetStockDates,
            ' fSetReveiwDates, fSetDrawingPower and fSetLimitAmount filter on.
            ExecuteQuery("insert into tableList values (96,'Limit','M')")
            ExecuteQuery("insert into tableList values (97,'LimitNature','P')")
            ExecuteQuery("insert into tableList values (98,'LoanDetails','M')")
            ExecuteQuery("insert into tableList values (99,'LoanRepaymentsSchedule','M')")
            ExecuteQuery("insert into tableList values (100,'Location','S')")
            ExecuteQuery("insert into tableList values (101,'Locker','M')")
            ExecuteQuery("insert into tableList values (102,'LockerAccount','M')")
            ExecuteQuery("insert into tableList values (103,'LockerBranchParameter','P')")
            ExecuteQuery("insert into tableList values (104,'LockerJoint','M')")
            ExecuteQuery("insert into tableList values (105,'LockerKey','P')")
            ExecuteQuery("insert into tableList values (106,'LockerParameter','P')")
            ExecuteQuery("insert into tableList values (107,'LockerTransactions','T')")
            ExecuteQuery("insert into tableList values (108,'LoginHistory','T')")
            ExecuteQuery("insert into tableList values (109,'MonthlyTurnOver','T')")
            ExecuteQuery("insert into tableList values (110,'MRTP','S')")
            ExecuteQuery("insert into tableList values (111,'MsgMst','M')")
            ExecuteQuery("insert into tableList values (112,'Nominees','M')")
            ExecuteQuery("insert into tableList values (113,'NPA','T')")
            ExecuteQuery("insert into tableList values (114,'NRICode','S')")
            ExecuteQuery("insert into tableList values (115,'obc','T')")
            ExecuteQuery("insert into tableList values (116,'occ','T')")
            ExecuteQuery("insert into tableList values (117,'OCCOBCReceive','T')")
            ExecuteQuery("insert into tableList values (118,'Occupation','S')")
            ExecuteQuery("insert into tableList values (119,'OperationMode','P')")
            ExecuteQuery("insert into tableList values (120,'Ownership','S')")
            ExecuteQuery("insert into tableList values (121,'PassBook','M')")
            ExecuteQuery("insert into tableList values (122,'PassingIndicator','P')")
            ExecuteQuery("insert into tableList values (123,'PassingLevel','P')")
            ExecuteQuery("insert into tableList values (124,'PayOrderTransactions','T')")
            ExecuteQuery("insert into tableList values (125,'PenalInterestIndicator','P')")
            ExecuteQuery("insert into tableList values (126,'PLRRate','P')")
            ExecuteQuery("insert into tableList values (127,'PowerOfAttorney','M')")
            ExecuteQuery("insert into tableList values (128,'Purpose','S')")
            ExecuteQuery("insert into tableList values (129,'RateMaster','P')")
            ExecuteQuery("insert into tableList values (130,'Refinance','S')")
            ExecuteQuery("insert into tableList values (131,'Regions','S')")
            ExecuteQuery("insert into tableList values (132,'Relation','S')")
            ExecuteQuery("insert into tableList values (133,'Remarks','M')")
            ExecuteQuery("insert into tableList values (134,'RemarkTypes','S')")
            ExecuteQuery("insert into tableList values (135,'RemitBrParameters','P')")
            ExecuteQuery("insert into tableList values (136,'RemitParameters','P')")
            ExecuteQuery("insert into tableList values (137,'RemitTransaction','T')")
            ExecuteQuery("insert into tableList values (138,'returnreason','M')")
            ExecuteQuery("insert into tableList values (139,'RiskFactor','S')")
            ExecuteQuery("insert into tableList values (140,'RunningNumbers','M')")
            ExecuteQuery("insert into tableList values (141,'SanctionBy','S')")
            ExecuteQuery("insert into tableList values (142,'SCC','S')")
            ExecuteQuery("insert into tableList values (143,'SCCClassification','S')")
            ExecuteQuery("insert into tableList values (144,'Scheme','S')")
            ExecuteQuery("insert into tableList values (145,'SecRegTable','M')")
            ExecuteQuery("insert into tableList values (146,'Sector','S')")
            ExecuteQuery("insert into tableList values (147,'SecurityBaseType','S')")
            ExecuteQuery("insert into tableList values (148,'SecurityClassification','S')")
            ExecuteQuery("insert into tableList values (149,'SecurityDetails','M')")
            ExecuteQuery("insert into tableList values (150,'SecurityDetailsEntry','M')")
            ExecuteQuery("insert into tableList values (151,'SecurityNature','P')")
            ExecuteQuery("insert into tableList values (152,'SecurityRateMaster','S')")
            ExecuteQuery("insert into tableList values (153,'Segment','S')")
            ExecuteQuery("insert into tableList values (154,'Signatories','M')")
            ExecuteQuery("insert into tableList values (155,'Signatures','M')")
            ExecuteQuery("insert into tableList values (156,'SSI','S')")
            ExecuteQuery("insert into tableList values (157,'StandingInstruction','M')")
            ExecuteQuery("insert into tableList values (158,'States','S')")
            ExecuteQuery("insert into tableList values (159,'StopPayment','M')")
            ExecuteQuery("insert into tableList values (160,'SuretyAccount','M')")
            ExecuteQuery("insert into tableList values (161,'SuretyMaster','M')")
            ExecuteQuery("insert into tableList values (162,'TDLink','M')")
            ExecuteQuery("insert into tableList values (163,'TDSMaster','M')")
            ExecuteQuery("insert into tableList values (164,'Terminals','T')")
            ExecuteQuery("insert into tableList values (165,'TokenMaster','M')")
            ExecuteQuery("insert into tableList values (166,'TransactionType','P')")
            ExecuteQuery("insert into tableList values (167,'transportmaster','M')")
            ExecuteQuery("insert into tableList values (168,'TrnCashDetails','T')")
            ExecuteQuery("insert into tableList values (169,'TrnClgDetails','T')")
            ExecuteQuery("insert into tableList values (170,'TrnClgMultipleCredit','T')")
            ExecuteQuery("insert into tableList values (172,'MonthlyTransactions','T')")
            ExecuteQuery("insert into tableList values (173,'TrnRemitDetails','T')")
            ExecuteQuery("insert into tableList values (174,'TwentyPoint','S')")
            ' Code 175 is the fixed table code GetListForUserCorrection filters on.
            ExecuteQuery("insert into tableList values (175,'Users','M')")
            ExecuteQuery("insert into tableList values (176,'WithdrawalPassingType','P')")
            ExecuteQuery("insert into tableList values (177,'Zones','S')")
            ExecuteQuery("insert into tableList values (178,'FLDSIQRatePattern','P')")
            ExecuteQuery("insert into tableList values (179,'TDSRatePattern','P')")
            ExecuteQuery("insert into tableList values (180,'ITAXRatePattern','P')")
            ExecuteQuery("insert into tableList values (181,'CreditRatePattern','P')")

            ExecuteQuery("insert into tableList values (443,'CustCellDetails','M')")
            ExecuteQuery("insert into tableList values (444,'CustomerNames','M')")
            ExecuteQuery("insert into tableList values (445,'KYCDetails','M')")
            ExecuteQuery("insert into tableList values (446,'CustAdditionalInfo','M')")

            ExecuteQuery("insert into tableList values (218,'IntRateMaster','M')")
            ExecuteQuery("insert into tableList values (235,'LimitAccount','M')")
            ExecuteQuery("insert into tableList values (236,'CIBILGapDataEntry','M')")
            ExecuteQuery("insert into tableList values (453,'FDODControl','M')")

            ExecuteQuery("insert into tableList values (501,'LoanReference','M')")
            ExecuteQuery("insert into tableList values (502,'offlinelimits','P')")
            ExecuteQuery("insert into tableList values (503,'CustomerTypeControl','P')")
            ExecuteQuery("insert into tableList values (504,'iNPAParameter','P')")
            ExecuteQuery("insert into tableList values (505,'MICRTransactionCode','P')")
            ExecuteQuery("insert into tableList values (506,'PRTDetails','P')")
            ExecuteQuery("insert into tableList values (507,'PPFControl','P')")
            ExecuteQuery("insert into tableList values (508,'BCTTParameters','P')")
            ExecuteQuery("insert into tableList values (509,'ppocontrol','P')")
            ExecuteQuery("insert into tableList values (510,'LCControl','P')")
            ExecuteQuery("insert into tableList values (511,'TODEntryParameter','P')")
            ExecuteQuery("insert into tableList values (512,'RTGSParameter','P')")
            ExecuteQuery("insert into tableList values (513,'BranchCashLimit','P')")
            ExecuteQuery("insert into tableList values (514,'RiskCategoryParameters','P')")
            ExecuteQuery("insert into tableList values (515,'FileCheckingParameter','P')")
            ExecuteQuery("insert into tableList values (516,'FXPolicyParameter','P')")
            ExecuteQuery("insert into tableList values (517,'CashInTransitParameter','P')")
            ExecuteQuery("insert into tableList values (518,'BullionParameters','P')")
            ExecuteQuery("insert into tableList values (519,'VaultMaster','P')")
            ExecuteQuery("insert into tableList values (520,'LoanRebatePara','P')")
            ExecuteQuery("insert into tableList values (521,'StopAccountAccessForBranch','P')")
            ExecuteQuery("insert into tableList values (522,'BackupParameters','P')")
            ExecuteQuery("insert into tableList values (523,'CellProviderMaster','P')")
            ExecuteQuery("insert into tableList values (524,'SMTPDetails','P')")
            ExecuteQuery("insert into tableList values (525,'AgentCode','P')")
            ExecuteQuery("insert into tableList values (526,'ActivityCode','P')")
            ExecuteQuery("insert into tableList values (527,'GradeMaster','P')")
            ExecuteQuery("insert into tableList values (528,'AdequacyCapitalMaster','P')")
            ExecuteQuery("insert into tableList values (529,'InspectionStatus','P')")
            ExecuteQuery("insert into tableList values (530,'UtilServiceType','P')")
            ExecuteQuery("insert into tableList values (531,'CounterGuarantee','P')")
            ExecuteQuery("insert into tableList values (532,'RejectCode','P')")
            ExecuteQuery("insert into tableList values (533,'Area','P')")
            ExecuteQuery("insert into tableList values (534,'CardType','P')")
            ExecuteQuery("insert into tableList values (535,'StockExchange','P')")
            ExecuteQuery("insert into tableList values (536,'Religion','P')")
            ExecuteQuery("insert into tableList values (537,'Caste','P')")
            ExecuteQuery("insert into tableList values (538,'House','P')")
            ExecuteQuery("insert into tableList values (539,'salariedgrade','P')")
            ExecuteQuery("insert into tableList values (540,'Vehicle','P')")
            ExecuteQuery("insert into tableList values (541,'Education','P')")
            ExecuteQuery("insert into tableList values (542,'SuspiciousTypes','P')")
            ' A name listed under two codes, such as LevelDesc at 94 and here, gets its full
            ' column list recorded under both numbers.
            ExecuteQuery("insert into tableList values (543,'LevelDesc','P')")
            ExecuteQuery("insert into tableList values (544,'LoanNature','P')")
            ExecuteQuery("insert into tableList values (545,'LoanSector','P')")
            ExecuteQuery("insert into tableList values (546,'LoanTerm','P')")
            ExecuteQuery("insert into tableList values (547,'LoanScheme','P')")
            ExecuteQuery("insert into tableList values (548,'LoanCategory','P')")
            ExecuteQuery("insert into tableList values (549,'LoanClassification','P')")
            ExecuteQuery("insert into tableList values (550,'CustStatus','P')")
            ExecuteQuery("insert into tableList values (551,'legalStatus','P')")
            ExecuteQuery("insert into tableList values (552,'Division','P')")
            ExecuteQuery("insert into tableList values (553,'Period','P')")
            ExecuteQuery("insert into tableList values (554,'SubSector','P')")
            ExecuteQuery("insert into tableList values (555,'SubPurpose','P')")
            ExecuteQuery("insert into tableList values (556,'TrnPurpose','P')")
            ExecuteQuery("insert into tableList values (557,'InvestorType','P')")
            ExecuteQuery("insert into tableList values (558,'ScriptTransaction','P')")
            ExecuteQuery("insert into tableList values (559,'ShareSecurityNature','P')")
            ExecuteQuery("insert into tableList values (560,'ClientType','P')")
            ExecuteQuery("insert into tableList values (561,'ClientSubType','P')")
            ExecuteQuery("insert into tableList values (562,'CategoryType','P')")
            ExecuteQuery("insert into tableList values (563,'CourierType','P')")
            ExecuteQuery("insert into tableList values (564,'GoldItemType','P')")
            ExecuteQuery("insert into tableList values (565,'BullionTypeMst','P')")
            ExecuteQuery("insert into tableList values (566,'Supplier','P')")
            ExecuteQuery("insert into tableList values (567,'RegistrationType','P')")
            ExecuteQuery("insert into tableList values (568,'InsuranceType','P')")
            ExecuteQuery("insert into tableList values (569,'DirectorMaster','P')")
            ExecuteQuery("insert into tableList values (570,'DirectChargesMst','P')")
            ExecuteQuery("insert into tableList values (571,'AccountRecoveryMst','P')")
            ExecuteQuery("insert into tableList values (572,'RejectReasonMaster','P')")
            ExecuteQuery("insert into tableList values (573,'SourceOfFund','P')")
            ExecuteQuery("insert into tableList values (574,'AcPurpose','P')")
            ExecuteQuery("insert into tableList values (575,'EmployedIn','P')")
            ExecuteQuery("insert into tableList values (576,'ReferedBy','P')")
            ExecuteQuery("insert into tableList values (577,'ExternalLocation','P')")
            ExecuteQuery("insert into tableList values (578,'OthPayTaxPattern','P')")
            ExecuteQuery("insert into tableList values (579,'RTGSBankMaster','P')")
            ExecuteQuery("insert into tableList values (580,'NPASubcodeMst','P')")
            ExecuteQuery("insert into tableList values (581,'OLTASMinorHead','P')")
            ExecuteQuery("insert into tableList values (582,'OLTASPayNature','P')")
            ExecuteQuery("insert into tableList values (583,'IMFCodeMaster','P')")
            ExecuteQuery("insert into tableList values (584,'BrokerMaster','P')")
            ExecuteQuery("insert into tableList values (585,'BranchDepartments','P')")
            ExecuteQuery("insert into tableList values (586,'Block','P')")
            ExecuteQuery("insert into tableList values (587,'District','P')")
            ExecuteQuery("insert into tableList values (588,'Gram','P')")
            ExecuteQuery("insert into tableList values (589,'Majhara','P')")
            ExecuteQuery("insert into tableList values (590,'Tahsil','P')")
            ExecuteQuery("insert into tableList values (591,'Thana','P')")
            ExecuteQuery("insert into tableList values (592,'CapitalBidderMst','P')")
            ExecuteQuery("insert into tableList values (593,'CapitalNoteIssue','P')")
            ExecuteQuery("insert into tableList values (594,'OCCBankMaster','P')")
            ' Code 595 is the table code GetRecordsForTables exempts from the account test when
            ' menuRights is 1.
            ExecuteQuery("insert into tableList values (595,'Menulist_Net','P')")
            ExecuteQuery("insert into tableList values (596,'MenufunctionNames','P')")
            ExecuteQuery("insert into tableList values (597,'ChargesMaster','P')")
            ExecuteQuery("insert into tableList values (598,'BranchGrade','P')")
            ExecuteQuery("insert into tableList values (599,'ChargesSubPatternSTaxMst','P')")
            ExecuteQuery("insert into tableList values (600,'ChargesPatternMaster','P')")
            ExecuteQuery("insert into tableList values (601,'BrGradeAcTypeCharges','P')")
            ExecuteQuery("insert into tableList values (602,'STaxMaster','P')")
            ExecuteQuery("insert into tableList values (603,'OtherChgPattern','P')")
            ExecuteQuery("insert into tableList values (604,'STaxPatterns','P')")
            ExecuteQuery("insert into tableList values (605,'chargessubpattern','P')")
            ExecuteQuery("insert into tableList values (606,'AcTypeAlertParameters','P')")
            ExecuteQuery("insert into tableList values (607,'CustTypeAlertParameters','P')")
            ExecuteQuery("insert into tableList values (608,'CustomerAlertParameters','P')")
            ExecuteQuery("insert into tableList values (609,'AccountAlertParameters','P')")
            ExecuteQuery("insert into tableList values (610,'alertparametersnew','P')")
            ExecuteQuery("insert into tableList values (611,'STATEMENTBYEMAIL','P')")
            ExecuteQuery("insert into tableList values (612,'CashierAccounts','P')")
            ExecuteQuery("insert into tableList values (613,'GuaranteeCtrl','P')")
            ExecuteQuery("insert into tableList values (614,'DelChnlParameters','P')")
            ExecuteQuery("insert into tableList values (615,'GLPLPassingLevels','P')")
            ExecuteQuery("insert into tableList values (616,'InsuranceAcMapping','P')")
            ExecuteQuery("insert into tablelist values (617,'Passinglevel_net','P')")
            ExecuteQuery("insert into tablelist values (618,'BankInformations','P')")
            ExecuteQuery("insert into tablelist values (619,'LoanPaymentFromSalary','M')")
            ExecuteQuery("insert into tablelist values (620,'CustomerRemarks','M')")
            ExecuteQuery("insert into tablelist values (621,'OthPayGLPLMaster','P')")
            ExecuteQuery("insert into tablelist values (622,'VATGLPLMaster','P')")
            ExecuteQuery("insert into tablelist values (623,'FriTransMaster','P')")
            ExecuteQuery("insert into tablelist values (624,'UtilityMaster','P')")
            ExecuteQuery("insert into tablelist values (625,'GovtChallanMaster','P')")
            ExecuteQuery("insert into tablelist values (626,'TaxLocation','P')")
            ExecuteQuery("insert into tablelist values (627,'RepoRate','P')")
            ExecuteQuery("insert into tablelist values (628,'VATPATTERN','P')")
            ExecuteQuery("insert into tablelist values (629,'MHCFDTDS','P')")
            ExecuteQuery("insert into tablelist values (630,'AcCloseChargesPara','P')")
            ExecuteQuery("insert into tablelist values (631,'iNPAIntIndicator','P')")
            ExecuteQuery("insert into tablelist values (632,'BalancesheetGroupMst','P')")
            ExecuteQuery("insert into tablelist values (633,'BalancesheetSubGroupMst','P')")
            ExecuteQuery("insert into tablelist values (634,'ShareCapitalShortFall','P')")
            ExecuteQuery("insert into tablelist values (635,'BranchHOAccounts','P')")
            ExecuteQuery("insert into tablelist values (636,'CustNetBankLimits','P')")
            ExecuteQuery("insert into tableList values (637,'FDReprint','M')")
            ExecuteQuery("insert into tableList values (638,'securitydata','M')")
            ExecuteQuery("insert into tableList values (639,'SecurityMaster','M')")
            ExecuteQuery("insert into tableList values (640,'InsuranceDetails','M')")
            ExecuteQuery("insert into tableList values (641,'TRNFIXEDDEPOSIT','M')")
            ExecuteQuery("insert into tableList values (642,'VaultType','P')")
            ExecuteQuery("insert into tableList values (643,'HotKey','P')")
            ExecuteQuery("insert into tableList values (644,'BullionStocks','P')")
            ExecuteQuery("insert into tableList values (645,'BullionRates','P')")
            ExecuteQuery("insert into tableList values (646,'CustomerDocument','P')")
            ExecuteQuery("insert into tableList values (647,'BranchTrnLimit','P')")
            ExecuteQuery("insert into tableList values (648,'CustomerSignatures','M')")
            ExecuteQuery("insert into tableList values (649,'Signatures','M')")
            ExecuteQuery("insert into tableList values (650,'CustSignHistory','M')")
            ExecuteQuery("insert into tableList values (651,'POWEROFATTORNEYPHOTOSIGN','M')")
            ExecuteQuery("insert into tableList values (652,'GUARDIANSIGNATURES','M')")
            ExecuteQuery("insert into tableList values (653,'CustomerDeathHistory','M')")
            ExecuteQuery("insert into tableList values (654,'CustomerInsolventHistory','M')")
            ExecuteQuery("insert into tableList values (655,'CustomerNominee','M')")
            ExecuteQuery("insert into tableList values (656,'Disbursementschedule','T')")
            ExecuteQuery("insert into tableList values (657,'ATMDetails','M')")
            ExecuteQuery("insert into tableList values (658,'UserGroupMapping','M')")
            ExecuteQuery("insert into tableList values (659,'ScheduleTypeMst','p')")
            ExecuteQuery("insert into tableList values (660,'ValidExtension','p')")
            ExecuteQuery("insert into tableList values (661,'AlertParameterLang','p')")
            ExecuteQuery("insert into tableList values (662,'RTGSHolidayMaster','p')")
            ExecuteQuery("insert into tableList values (663,'AlertMaster','p')")
            ExecuteQuery("insert into tableList values (664,'cashflowparameter','p')")
            ExecuteQuery("insert into tableList values (665,'loanprecloserpara','p')")
            ExecuteQuery("insert into tableList values (666,'InterBankBorrowing','p')")
            ExecuteQuery("insert into tableList values (667,'LoanRatePatternFixedFloat','p')")
            ExecuteQuery("insert into tableList values (668,'DepositRatePatternFixedFloat','p')")
            ExecuteQuery("insert into tableList values (669,'listenermaster','p')")
            ExecuteQuery("insert into tableList values (670,'MinBalanceAcTypeMapping','p')")
            ExecuteQuery("insert into tableList values (671,'markaccloseparameter','p')")
            ExecuteQuery("insert into tableList values (672,'CustomerGroupMaster','M')")
            ExecuteQuery("insert into tableList values (673,'InstructingAuthority','M')")
            ExecuteQuery("insert into tableList values (674,'BlackListedCustomers','M')")
            ExecuteQuery("insert into tableList values (675,'accounttypeLoan','P')")
            ExecuteQuery("insert into tableList values (676,'DayEndSweepMst','M')")
            ExecuteQuery("insert into tableList values (677,'fixedMaturityPara','M')")
            ExecuteQuery("insert into tableList values (678,'AcTypeConstitutionMapping','P')")
            ExecuteQuery("insert into tableList values (679,'KPIMst','M')")
            ExecuteQuery("insert into tableList values (680,'KPIEntry','M')")
            ExecuteQuery("insert into tableList values (681,'insurancecontrol','P')")
            ExecuteQuery("insert into tableList values (682,'BudgetMainGroupMaster','M')")
            ExecuteQuery("insert into tableList values (683,'SubMemberBanks','M')")
            ExecuteQuery("insert into tableList values (684,'FridayMaster','M')")
            ExecuteQuery("insert into tableList values (685,'ProfitSharingAccounts','M')")

            ExecuteQuery("insert into tablelist values (1000,'BankCreditLine','P')")

            'Miscellaneous Table
            ExecuteQuery("insert into tableList values (1223,'GuardianSignatures','M')")

            ' An empty tablelist returns False without touching tableandfieldnames; otherwise the
            ' registry is rebuilt and the method returns True.
            dtTable = OpenDataTable("select * from tablelist order by code ")
            If dtTable.Rows.Count > 0 Then
                Dim iSql As String
                If Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' tableandfieldnames is emptied just before the insert, so between the two
                    ' statements every GetTableCode and GetFieldCode lookup finds nothing.
                    ExecuteQuery("truncate table tableandfieldnames")
                    ' On Oracle, columns come from the COL and TAB catalog views with names
                    ' matched case-insensitively, and FieldNumber is colno minus one, so a table's
                    ' first column is field 0 and its third is field 2. FieldType is written as 0
                    ' and FieldDescription repeats the column name. A tablelist name with no
                    ' matching table contributes no rows.
                    iSql = "insert into tableandfieldnames" & _
                      " SELECT t.code as TableNumber,s.colno-1 as FieldNumber,s.cname as Fieldname,0 as Fieldtype," & _
                      "s.cname as FieldDescription,t.tablename,case when t.type = 'P' then 2 WHEN T.TYPE='S' THEN 3 else 1 end  as tabletype" & _
                      " FROM COL s,tab so,tablelist t" & _
                      " where upper(s.TName) = upper(so.TName)" & _
                      " and so.TabType = 'TABLE' " & _
                      " and upper(so.tname) = upper(t.tablename)" & _
                      " order by t.code,s.colno"
                    ExecuteQuery(iSql)
                Else
                    ExecuteQuery("truncate table tableandfieldnames")
                    ' On SQL Server, columns of user tables, XTYPE 'U', come from SYSCOLUMNS
                    ' joined to SYSOBJECTS, with FieldNumber as colid minus one and names compared
                    ' under the database collation, so field numbers follow column order here as
                    ' well.
                    iSql = "insert into tableandfieldnames " & _
                        "SELECT t.code as TableNumber,s.colid-1 as FieldNumber,s.name as Fieldname,0 as Fieldtype,s.name as FieldDescription,t.tablename," & _
                        "case when t.type = 'P' then 2 WHEN T.TYPE='S' THEN 3 else 1 end  as tabletype " & _
                        " FROM SYSCOLUMNS s,SYSOBJECTS so,tablelist t" & _
                        " where s.id = so.id and so.XTYPE = 'U' " & _
                        " and so.name = t.tablename " & _
                        " order by tablenumber,colid"
                    ExecuteQuery(iSql)
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateTableFieldsList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the old and new value of one field in one batch, with nulls replaced by 0 through
    ''' the database's null function.
    ''' </summary>
    Public Function GetOldValueNewValue(ByVal lngBatchid As Long, ByVal lngtablecode As Long, ByVal lngfieldcode As Long) As DataTable
        Dim sSql As String
        Try
            sSql = "select " & GetIsNullForSQL() & "(oldvalue,0) as oldvalue," & GetIsNullForSQL() & "(newvalue,0) as  oldvalue From changehistory where batchid =" & lngBatchid & " and tablecode =" & lngtablecode & " and fieldcode = " & lngfieldcode
            Return OpenDataTable(sSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOldValueNewValue", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Closes a batch, or a comma-separated list of batches, in a branch: Authorised becomes 1, or
    ''' 9 when pIsRejected is True, and the supervisor, authorising node and current date and time
    ''' are stored. FirstCode and SecondCode narrow the update when supplied. Rows are updated
    ''' whatever their current Authorised value, and the method returns True whenever the statement
    ''' runs without raising.
    ''' </summary>
    Public Function MarkhistoryAutho(ByVal lgBatchId As Integer, ByVal lgBranchId As Integer, ByVal iSpr As Integer, ByVal pauthonode As Integer, ByVal pIsRejected As Boolean, Optional ByVal pFirstCd As Object = Nothing, Optional ByVal pSecondCd As Object = Nothing, Optional ByVal pEffDate As Object = Nothing, Optional ByVal pBatchId As String = "") As Boolean
        Dim sSQL, IsNullSql As String
        Dim sysDate As String
        Try
            sysDate = GetDateStringForSQL(Now)

            If (pBatchId & "").Trim <> "" Then
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' The time is formatted with the EN-GB culture as dd-MMM-yyyy HH:mm:ss, so
                    ' month abbreviations stay English whatever the thread culture; Oracle
                    ' converts it with to_date and the matching DD-MON-YYYY HH24:MI:SS mask, while
                    ' SQL Server receives the same text as a quoted literal. Five past two in the
                    ' afternoon on the ninth of March becomes '09-Mar-', the year and ' 14:05:00'.
                    sSQL = "Update ChangeHistory Set Authorised=" & IIf(pIsRejected, 9, 1) & ",Supervisor=" & iSpr & ",AuthoNode =" & pauthonode & ",AuthoDate = to_date('" & Now.ToString("dd-MMM-yyyy HH:mm:ss", New System.Globalization.CultureInfo("EN-GB")) & "','DD-MON-YYYY HH24:MI:SS')" & " Where BatchId in (" & SqlNumberList(pBatchId) & ") And BranchCode=" & lgBranchId
                Else
                    sSQL = "Update ChangeHistory Set Authorised=" & IIf(pIsRejected, 9, 1) & ",Supervisor=" & iSpr & ",AuthoNode =" & pauthonode & ",AuthoDate = '" & Now.ToString("dd-MMM-yyyy HH:mm:ss", New System.Globalization.CultureInfo("EN-GB")) & "'" & " Where BatchId in (" & SqlNumberList(pBatchId) & ") And BranchCode=" & lgBranchId & " "
                End If
            Else
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSQL = "Update ChangeHistory Set Authorised=" & IIf(pIsRejected, 9, 1) & ",Supervisor=" & iSpr & ",AuthoNode =" & pauthonode & ",AuthoDate = to_date('" & Now.ToString("dd-MMM-yyyy HH:mm:ss", New System.Globalization.CultureInfo("EN-GB")) & "','DD-MON-YYYY HH24:MI:SS')" & " Where BatchId=" & lgBatchId & " And BranchCode=" & lgBranchId
                Else
                    sSQL = "Update ChangeHistory Set Authorised=" & IIf(pIsRejected, 9, 1) & ",Supervisor=" & iSpr & ",AuthoNode =" & pauthonode & ",AuthoDate = '" & Now.ToString("dd-MMM-yyyy HH:mm:ss", New System.Globalization.CultureInfo("EN-GB")) & "'" & " Where BatchId=" & lgBatchId & " And BranchCode=" & lgBranchId & " "
                End If
            End If

            ' These filters are appended after the BranchCode condition, so they narrow both the
            ' single-batch and batch-list forms; each value must be numeric or SqlNumber raises
            ' ArgumentException.
            If Not IsNothing(pFirstCd) Then
                sSQL = sSQL & " And FirstCode=" & SqlNumber(pFirstCd)
            End If
            If Not IsNothing(pSecondCd) Then
                sSQL = sSQL & " And SecondCode=" & SqlNumber(pSecondCd)
            End If
            ExecuteQuery(sSQL)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkhistoryAutho", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Builds a Crystal report of verified changes, VerifyStatus above 0, for tables of TableType 2
    ''' over a VerifyDate range, optionally for one table code, with operator and verifier alpha
    ''' codes. blndata tells the caller whether any rows were found; when none are, the method
    ''' returns Nothing without loading a report.
    ''' </summary>
    Public Function GetChangeHistoryVarificationReport(ByRef blndata As Boolean, ByVal sTitle As String, ByVal FVerifyDate As Date, ByVal TVerifyDate As Date, _
                                                       ByVal mTableCode As Int32, ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal pblBankName As String, _
                                                       ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtChangeHistory As DataTable
        Dim objReport As New clsCallReport
        Dim strTableSql As String = String.Empty
        Dim sSQL As String
        Try
            If mTableCode <> -1 Then
                strTableSql = " and ch.Tablecode = " & mTableCode
            End If

            ' VerifyBy is left-joined to users a second time as Spr, so rows verified under an
            ' unknown code keep an empty verifier.
            sSQL = " Select ch.Auto, ch.OldDesc, ch.NewDesc,ch.operator,ch.corrdate,ch.CorrsysDate,ch.BatchId,ch.FirstCode,ch.SecondCode,ch.acno,u.alphacode,tn.tablename,ch.EffectiveDate,u2.alphacode as Spr,ch.VerifyStatus,ch.VerifyRemarks,ch.VerifyDate " & _
                       " From ChangeHistory ch left outer join users u on ch.Operator=u.code " & _
                       " left outer join users u2 on ch.VerifyBy=u2.code " & _
                       " inner join (select TableNumber,tablename from tableandfieldnames where tabletype=2 group by TableNumber,tablename) tn on ch.Tablecode=tn.TableNumber " & _
                       " Where ch.VerifyStatus > 0 " & strTableSql & _
                       " And ch.VerifyDate Between '" & GetDateStringForSQL(FVerifyDate) & "' And '" & GetDateStringForSQL(TVerifyDate) & "' order by ch.BatchId desc,ch.auto "

            dtChangeHistory = OpenDataTable(sSQL, "GetChangeHistoryVarificationReport")

            If dtChangeHistory.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            blndata = True

            ' clsCallReport.GetReport loads report 13615; if it reports failure, no data source or
            ' header is set, yet blndata stays True and objReport.m_Report is returned as it
            ' stands.
            If objReport.GetReport(13615, EnumClass.RptFileTypeEnum.Frpt) = True Then
                objReport.m_Report.Database.Tables(0).SetDataSource(dtChangeHistory)
                With objReport.m_Report
                    Dim objHeadArea = .ReportDefinition.Areas.Item("PageHeaderArea1")
                    ' The header text objects are set by name inside their own Try with an empty
                    ' Catch, so an error on any one of them skips the remaining ones and the
                    ' report is still returned.
                    Try
                        CType(objHeadArea.Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                        CType(objHeadArea.Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sTitle
                        CType(objHeadArea.Sections(0).ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    Catch ex As Exception
                    End Try
                    objHeadArea = Nothing
                End With
            End If
            blndata = True
            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChangeHistoryVarificationReport", gModuleName)
        Finally
            objReport = Nothing
            If Not dtChangeHistory Is Nothing Then
                dtChangeHistory.Clear()
                dtChangeHistory.Dispose()
                dtChangeHistory = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds a Crystal report of menu-rights changes over a CorrDate range for the selected user
    ''' levels. Each history row of the USERRIGHTS and LOCATIONRIGHTS fields of MENULIST_NET is
    ''' paired with each selected level, giving one output row per change per level, and each rights
    ''' string is read one character per level code. blndata reports whether any rows were found;
    ''' with none the method returns Nothing.
    ''' </summary>
    Public Function GetMenuRightsChangeReport(ByRef blndata As Boolean, ByVal sTitle As String, ByVal FStartDate As Date, ByVal TEndDate As Date, _
                                                       ByVal mWorkingDate As Object, ByVal mBranchCode As Integer, ByVal pblBankName As String, _
                                                       ByVal pblBranchName As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer, _
                                                       ByVal pShowLocatoinRights As Int16, ByVal pUserLevel As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dtChangeHistory As DataTable
        Dim objReport As New clsCallReport
        Dim strTableSql As String = String.Empty
        Dim sSQL As String
        Try
            ' GetSubStringForSQL supplies the substring function name of the current database,
            ' used as name(text, start, length) in every extraction below.
            Dim substrSql As String = GetSubStringForSQL()

            pUserLevel = SqlNumberList(pUserLevel)

            ' voldright and vnewright take the character at position l.code: with OldValue '1011',
            ' level 2 reads '0' and level 3 reads '1'. For field code 14 the first ten positions
            ' are compared one by one; where they differ, vTypeK holds the old character and
            ' vTypeNK the new one, otherwise both are null. LevelDesc is limited to langid EN-US,
            ' and pShowLocatoinRights is echoed as a constant column for the report.
            sSQL = " select " & pShowLocatoinRights & " as ShowLocationRights, c.CorrDate,c.CorrsysDate,u.alphacode, c.BatchId,c.fieldcode,m.code as MenuCode," & _
                            "l.code as LevelCode,m.functionname,l.descr," & substrSql & "(c.OldValue,l.code,1) as voldright," & substrSql & "(c.NewValue,l.code,1) vnewright ," & _
                            " case when c.FieldCode=14 and " & substrSql & "(c.OldValue,1,1)<>" & substrSql & "(c.NewValue,1,1) then " & substrSql & "(c.OldValue,1,1)" & _
                            " else null end as vType1,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,2,1)<>" & substrSql & "(c.NewValue,2,1) then " & substrSql & "(c.OldValue,2,1)" & _
                            " else null end as vType2,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,3,1)<>" & substrSql & "(c.NewValue,3,1) then " & substrSql & "(c.OldValue,3,1)" & _
                            " else null end as vType3,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,4,1)<>" & substrSql & "(c.NewValue,4,1) then " & substrSql & "(c.OldValue,4,1)" & _
                            " else null end as vType4,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,5,1)<>" & substrSql & "(c.NewValue,5,1) then " & substrSql & "(c.OldValue,5,1)" & _
                            " else null end as vType5,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,6,1)<>" & substrSql & "(c.NewValue,6,1) then " & substrSql & "(c.OldValue,6,1)" & _
                            " else null end as vType6,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,7,1)<>" & substrSql & "(c.NewValue,7,1) then " & substrSql & "(c.OldValue,7,1)" & _
                            " else null end as vType7,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,8,1)<>" & substrSql & "(c.NewValue,8,1) then " & substrSql & "(c.OldValue,8,1)" & _
                            " else null end as vType8,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,9,1)<>" & substrSql & "(c.NewValue,9,1) then " & substrSql & "(c.OldValue,9,1)" & _
                            " else null end as vType9,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,10,1)<>" & substrSql & "(c.NewValue,10,1) then " & substrSql & "(c.OldValue,10,1)" & _
                            " else null end as vType10  , case when c.FieldCode=14 and " & substrSql & "(c.OldValue,1,1)<>" & substrSql & "(c.NewValue,1,1) then " & substrSql & "(c.NewValue,1,1)" & _
                            " else null end as vTypeN1,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,2,1)<>" & substrSql & "(c.NewValue,2,1) then " & substrSql & "(c.NewValue,2,1)" & _
                            " else null end as vTypeN2,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,3,1)<>" & substrSql & "(c.NewValue,3,1) then " & substrSql & "(c.NewValue,3,1)" & _
                            " else null end as vTypeN3,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,4,1)<>" & substrSql & "(c.NewValue,4,1) then " & substrSql & "(c.NewValue,4,1)" & _
                            " else null end as vTypeN4,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,5,1)<>" & substrSql & "(c.NewValue,5,1) then " & substrSql & "(c.NewValue,5,1)" & _
                            " else null end as vTypeN5,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,6,1)<>" & substrSql & "(c.NewValue,6,1) then " & substrSql & "(c.NewValue,6,1)" & _
                            " else null end as vTypeN6,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,7,1)<>" & substrSql & "(c.NewValue,7,1) then " & substrSql & "(c.NewValue,7,1)" & _
                            " else null end as vTypeN7,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,8,1)<>" & substrSql & "(c.NewValue,8,1) then " & substrSql & "(c.NewValue,8,1)" & _
                            " else null end as vTypeN8,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,9,1)<>" & substrSql & "(c.NewValue,9,1) then " & substrSql & "(c.NewValue,9,1)" & _
                            " else null end as vTypeN9,case when c.FieldCode=14 and " & substrSql & "(c.OldValue,10,1)<>" & substrSql & "(c.NewValue,10,1) then " & substrSql & "(c.NewValue,10,1)" & _
                            " else null end as vTypeN10 " & _
                            " from ChangeHistory c left outer join users u on c.Operator=u.code, LevelDesc l,menulist_net m " & _
                            " where c.FieldCode in (select FieldNumber from TableAndFieldNames where UPPER(TableName)='MENULIST_NET' and UPPER(FieldName) in ('USERRIGHTS','LOCATIONRIGHTS') group by FieldNumber)" & _
                            " and c.TableCode in (select tablenumber from TableAndFieldNames where UPPER(TableName)='MENULIST_NET' group by tablenumber)" & _
                            " and upper(l.langid)='EN-US' and m.code=c.firstcode " & _
                            " and l.code in (" & pUserLevel & ") " & _
                            " And c.CorrDate Between '" & GetDateStringForSQL(FStartDate) & "' And '" & GetDateStringForSQL(TEndDate) & "' order by  m.code,c.BatchId,l.code,c.fieldcode "

            dtChangeHistory = OpenDataTable(sSQL, "GetMenuRightsChangeReport")

            If dtChangeHistory.Rows.Count <= 0 Then
                blndata = False
                Exit Function
            End If

            ' These expression columns turn the extracted characters into labels computed by the
            ' DataTable itself: '1' shows as Yes, '0' as No, and anything else, null included, as
            ' an empty string. With OldValue '10' and NewValue '11' on field 14, position 2
            ' differs, so Type2 reads No and TypeN2 reads Yes.
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("oldright", GetType(String)))
            dtChangeHistory.Columns.Item("oldright").Expression = "IIF(voldright = '1', 'Yes', IIF(voldright = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("newright", GetType(String)))
            dtChangeHistory.Columns.Item("newright").Expression = "IIF(vnewright = '1', 'Yes', IIF(vnewright = '0', 'No', ''))"

            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type1", GetType(String)))
            dtChangeHistory.Columns.Item("Type1").Expression = "IIF(vType1 = '1', 'Yes', IIF(vType1 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type2", GetType(String)))
            dtChangeHistory.Columns.Item("Type2").Expression = "IIF(vType2 = '1', 'Yes', IIF(vType2 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type3", GetType(String)))
            dtChangeHistory.Columns.Item("Type3").Expression = "IIF(vType3 = '1', 'Yes', IIF(vType3 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type4", GetType(String)))
            dtChangeHistory.Columns.Item("Type4").Expression = "IIF(vType4 = '1', 'Yes', IIF(vType4 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type5", GetType(String)))
            dtChangeHistory.Columns.Item("Type5").Expression = "IIF(vType5 = '1', 'Yes', IIF(vType5 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type6", GetType(String)))
            dtChangeHistory.Columns.Item("Type6").Expression = "IIF(vType6 = '1', 'Yes', IIF(vType6 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type7", GetType(String)))
            dtChangeHistory.Columns.Item("Type7").Expression = "IIF(vType7 = '1', 'Yes', IIF(vType7 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type8", GetType(String)))
            dtChangeHistory.Columns.Item("Type8").Expression = "IIF(vType8 = '1', 'Yes', IIF(vType8 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type9", GetType(String)))
            dtChangeHistory.Columns.Item("Type9").Expression = "IIF(vType9 = '1', 'Yes', IIF(vType9 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("Type10", GetType(String)))
            dtChangeHistory.Columns.Item("Type10").Expression = "IIF(vType10 = '1', 'Yes', IIF(vType10 = '0', 'No', ''))"

            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN1", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN1").Expression = "IIF(vTypeN1 = '1', 'Yes', IIF(vTypeN1 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN2", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN2").Expression = "IIF(vTypeN2 = '1', 'Yes', IIF(vTypeN2 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN3", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN3").Expression = "IIF(vTypeN3 = '1', 'Yes', IIF(vTypeN3 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN4", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN4").Expression = "IIF(vTypeN4 = '1', 'Yes', IIF(vTypeN4 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN5", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN5").Expression = "IIF(vTypeN5 = '1', 'Yes', IIF(vTypeN5 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN6", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN6").Expression = "IIF(vTypeN6 = '1', 'Yes', IIF(vTypeN6 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN7", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN7").Expression = "IIF(vTypeN7 = '1', 'Yes', IIF(vTypeN7 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN8", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN8").Expression = "IIF(vTypeN8 = '1', 'Yes', IIF(vTypeN8 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN9", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN9").Expression = "IIF(vTypeN9 = '1', 'Yes', IIF(vTypeN9 = '0', 'No', ''))"
            dtChangeHistory.Columns.Add(New System.Data.DataColumn("TypeN10", GetType(String)))
            dtChangeHistory.Columns.Item("TypeN10").Expression = "IIF(vTypeN10 = '1', 'Yes', IIF(vTypeN10 = '0', 'No', ''))"

            blndata = True

            ' Report 13652 is loaded the same way as in GetChangeHistoryVarificationReport, with
            ' the same silent handling of missing header objects and the same return of m_Report
            ' when loading fails.
            If objReport.GetReport(13652, EnumClass.RptFileTypeEnum.Frpt) = True Then
                objReport.m_Report.Database.Tables(0).SetDataSource(dtChangeHistory)
                With objReport.m_Report
                    Dim objHeadArea = .ReportDefinition.Areas.Item("PageHeaderArea1")
                    Try
                        CType(objHeadArea.Sections(0).ReportObjects.Item("txtBankName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = pblBankName & " " & pblBranchName & " " & pblCityName
                        CType(objHeadArea.Sections(0).ReportObjects.Item("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = sTitle
                        CType(objHeadArea.Sections(0).ReportObjects.Item("txtUserId"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & "/" & terminalid
                    Catch ex As Exception
                    End Try
                    objHeadArea = Nothing
                End With
            End If
            blndata = True
            Return objReport.m_Report

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMenuRightsChangeReport", gModuleName)
        Finally
            objReport = Nothing
            If Not dtChangeHistory Is Nothing Then
                dtChangeHistory.Clear()
                dtChangeHistory.Dispose()
                dtChangeHistory = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Vets a value before it is spliced into SQL as a number. Decimal.TryParse with
    ''' NumberStyles.Float and the invariant culture accepts surrounding spaces, a sign, a point and
    ''' an exponent, so ' -3.5 ' and '1e3' pass, while '1,000', '12x', an empty value and numbers
    ''' beyond the Decimal range raise ArgumentException. The return is the caller's own text
    ''' trimmed, not the parsed number, so '1e3' reaches the SQL as 1e3 and '07' as 07.
    ''' </summary>
    Private Function SqlNumber(ByVal pValue As Object) As String
        Dim sValue As String = CStr(pValue)
        Dim dValue As Decimal
        If Not Decimal.TryParse(sValue, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, dValue) Then
            Throw New ArgumentException("Invalid numeric value: " & sValue)
        End If
        Return sValue.Trim
    End Function

    ''' <summary>
    ''' Applies SqlNumber to each comma-separated item and joins them back with plain commas: '5, 7
    ''' ,9' becomes '5,7,9'. An empty string or a trailing comma produces an empty item, which
    ''' raises ArgumentException, so callers that accept an empty list test for it before calling.
    ''' </summary>
    Private Function SqlNumberList(ByVal pList As String) As String
        Dim sParts() As String = (pList & "").Split(","c)
        For i As Integer = 0 To sParts.Length - 1
            sParts(i) = SqlNumber(sParts(i))
        Next
        Return String.Join(",", sParts)
    End Function
#End Region
End Class
