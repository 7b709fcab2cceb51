' Maps one row of the TRNNETCLUB table onto public fields and moves it between those fields and
' the database using SQL text built by string concatenation. The two insert methods read every
' field except Auto and LockForReversal and emit one INSERT, either on a caller-supplied
' connection and transaction or through the IBB database path. GetRecord and GetRecordForReversal
' first reset all fields through InitializeValues, then fill them from the first matching row, so
' after a False result the fields hold defaults. MarkLockForReversal and MarkUnLockForReversal set
' the flag that GetRecordForReversal filters on. MarkReversed reloads the row through GetRecord
' before updating ReversalAuto.
Partial Public Class dTrnNetClub
    Inherits DataCommon

    ''' <summary>
    ''' Module identifier passed to basGen.LANVOVEXError by the read and MarkReversed error paths;
    ''' the insert methods pass their own literal instead.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnNetClub"
    ''' <summary>
    ''' Used both to ask dbHelper.GetFieldNames for the select list and as the name of the DataTable
    ''' returned by OpenDataTable; the SQL text itself spells the table name directly.
    ''' </summary>
    Protected Const TableName As String = "TRNNETCLUB"

    ''' <summary>
    ''' Read back from the auto column but never written by either insert, so after an insert this
    ''' field does not reflect the new row until it is reloaded.
    ''' </summary>
    Public Auto As Integer
    Public TrnDate As Date
    Public UniqueNumber As Long
    Public TDBatchNumber As Integer
    Public ScrollId As Integer
    Public Amount As Decimal
    Public Particulars As String
    Public OrgCRDR As Byte
    Public OrgBankID As Integer
    Public OrgBankName As String
    Public OrgBranchID As Integer
    Public OrgBranchName As String
    Public RespBankID As Integer
    Public RespBankName As String
    Public RespBranchID As Integer
    Public RespBranchName As String
    Public OrgUser As Integer
    Public Status As Byte
    Public EntryTime As Date
    Public ReversalNumber As Long
    Public ReversalAuto As Integer
    ''' <summary>
    ''' Typed Object so it can hold Nothing as well as a Date; the inserts write NULL whenever
    ''' IsDate rejects it, and the readers leave it Nothing when the column is null or not a date.
    ''' </summary>
    Public ReversalTime As Object
    ''' <summary>
    ''' 1 marks a row as locked and 0 as unlocked, as written by MarkLockForReversal and
    ''' MarkUnLockForReversal; neither reader loads it, so after a read it is always 0 from
    ''' InitializeValues.
    ''' </summary>
    Public LockForReversal As Short

    ''' <summary>
    ''' Builds one INSERT from the current field values and runs it on the caller's connection and
    ''' transaction, so the row is written inside the caller's unit of work. Returns True once
    ''' ExecuteQuery returns; on an exception it hands it to basGen.LANVOVEXError and, if that call
    ''' returns, the function ends without a Return and yields False.
    ''' </summary>
    Public Function InsertUpdate(ByVal pConnObj As Common.DbConnection, ByVal pTransObj As Common.DbTransaction) As Boolean
        Dim sbSQL As System.Text.StringBuilder
        Dim lSQL As String
        Try
            sbSQL = New System.Text.StringBuilder
            sbSQL.Append("insert  into TrnNetclub (TrnDate,UniqueNumber,TDBatchNumber,	ScrollId,Amount,Particulars,OrgCRDR,	OrgBankID,	OrgBankName,	OrgBranchID,	OrgBranchName,	RespBankID,	RespBankName,	RespBranchID,	RespBranchName,	OrgUser,	Status,	EntryTime, reversalnumber, reversalauto, reversaltime) ")
            sbSQL.Append("values ('")
            ' Dates are written as quoted literals in the SQLDATEFORMAT(False) layout, the same
            ' format GetRecord uses for its TrnDate filter.
            sbSQL.Append(Me.TrnDate.ToString(SQLDATEFORMAT(False)))
            sbSQL.Append("',")
            sbSQL.Append(Me.UniqueNumber.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.TDBatchNumber.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.ScrollId.ToString)
            sbSQL.Append(",")
            ' Invariant culture keeps a dot as the decimal separator, e.g. 1234.5 is written as
            ' 1234.5 rather than 1234,5 under a comma-decimal thread culture, which would
            ' otherwise split into two SQL values.
            sbSQL.Append(Me.Amount.ToString(System.Globalization.CultureInfo.InvariantCulture))
            sbSQL.Append(",'")
            ' Single quotes are doubled so text such as Bank's becomes Bank''s and stays inside
            ' the quoted SQL literal; the four name fields below get the same treatment.
            sbSQL.Append(Replace(Me.Particulars.ToString, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.OrgCRDR.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.OrgBankID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.OrgBankName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.OrgBranchID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.OrgBranchName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.RespBankID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.RespBankName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.RespBranchID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.RespBranchName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.OrgUser.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.Status.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Me.EntryTime.ToString(SQLDATEFORMAT(False)))
            sbSQL.Append("', ")
            sbSQL.Append(Me.ReversalNumber.ToString)
            sbSQL.Append(", ")
            sbSQL.Append(Me.ReversalAuto.ToString & ",")
            ' IsDate is False for Nothing and for non-date values, so an unset ReversalTime
            ' becomes SQL NULL rather than a formatted date.
            If IsDate(Me.ReversalTime) Then
                sbSQL.Append("'" & CDate(Me.ReversalTime).ToString(SQLDATEFORMAT(False)) & "'")
            Else
                sbSQL.Append("NULL")
            End If
            sbSQL.Append(")")
            lSQL = sbSQL.ToString

            ExecuteQuery(lSQL, pConnObj, pTransObj)
            Return True
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "InsertUpdate", "dtransaction.dTrnNetClub", True)
        Finally
            sbSQL = Nothing
            lSQL = ""
        End Try
    End Function

    ''' <summary>
    ''' Emits the same INSERT text as InsertUpdate but runs it through ExecuteQuery's IBB form,
    ''' without a caller-supplied connection or transaction. The error path and the False result on
    ''' failure match InsertUpdate.
    ''' </summary>
    Public Function InsertUpdateForIBB() As Boolean
        Dim sbSQL As System.Text.StringBuilder
        Dim lSQL As String
        Try
            sbSQL = New System.Text.StringBuilder
            sbSQL.Append("insert  into TrnNetclub (TrnDate,UniqueNumber,TDBatchNumber,	ScrollId,Amount,Particulars,OrgCRDR,	OrgBankID,	OrgBankName,	OrgBranchID,	OrgBranchName,	RespBankID,	RespBankName,	RespBranchID,	RespBranchName,	OrgUser,	Status,	EntryTime, reversalnumber, reversalauto, reversaltime) ")
            sbSQL.Append("values ('")
            sbSQL.Append(Me.TrnDate.ToString(SQLDATEFORMAT(False)))
            sbSQL.Append("',")
            sbSQL.Append(Me.UniqueNumber.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.TDBatchNumber.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.ScrollId.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.Amount.ToString(System.Globalization.CultureInfo.InvariantCulture))
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.Particulars.ToString, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.OrgCRDR.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.OrgBankID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.OrgBankName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.OrgBranchID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.OrgBranchName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.RespBankID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.RespBankName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.RespBranchID.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Replace(Me.RespBranchName, "'", "''"))
            sbSQL.Append("',")
            sbSQL.Append(Me.OrgUser.ToString)
            sbSQL.Append(",")
            sbSQL.Append(Me.Status.ToString)
            sbSQL.Append(",'")
            sbSQL.Append(Me.EntryTime.ToString(SQLDATEFORMAT(False)))
            sbSQL.Append("', ")
            sbSQL.Append(Me.ReversalNumber.ToString)
            sbSQL.Append(", ")
            sbSQL.Append(Me.ReversalAuto.ToString & ",")
            If IsDate(Me.ReversalTime) Then
                sbSQL.Append("'" & CDate(Me.ReversalTime).ToString(SQLDATEFORMAT(False)) & "'")
            Else
                sbSQL.Append("NULL")
            End If
            sbSQL.Append(")")
            lSQL = sbSQL.ToString

            ' The True argument and Enums.Database.IBB select the target; the lock, unlock and
            ' MarkReversed updates use the same call form.
            ExecuteQuery(lSQL, True, Enums.Database.IBB)

            Return True
        Catch ex As Exception
            basGen.LANVOVEXError(ex, "InsertUpdateForIBB", "dtransaction.dTrnNetClub", True)
        Finally
            sbSQL = Nothing
            lSQL = ""
        End Try
    End Function

    ''' <summary>
    ''' Sets LockForReversal to 1 for every row with this UniqueNumber, which makes
    ''' GetRecordForReversal skip them until MarkUnLockForReversal sets it back to 0. Any exception
    ''' is swallowed and reported only as False, and an update that matches no rows still returns
    ''' True.
    ''' </summary>
    Public Function MarkLockForReversal(ByVal iUniqueNumber As Long) As Boolean
        Try
            Dim lSQL As String = "Update TRNNETCLUB set LockForReversal=1 where UniqueNumber=" & iUniqueNumber
            ExecuteQuery(lSQL, True, Enums.Database.IBB)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of MarkLockForReversal: writes 0, which the reversal lookup treats the same as
    ''' NULL, and reports failures only as False.
    ''' </summary>
    Public Function MarkUnLockForReversal(ByVal iUniqueNumber As Long) As Boolean
        Try
            Dim lSQL As String = "Update TRNNETCLUB set LockForReversal=0 where UniqueNumber=" & iUniqueNumber
            ExecuteQuery(lSQL, True, Enums.Database.IBB)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Loads the row for this UniqueNumber only when it is not locked, returning True if one was
    ''' found. Fields are reset first, so on False they hold InitializeValues defaults; exceptions
    ''' go through LANVOVEXError and are rethrown.
    ''' </summary>
    Public Function GetRecordForReversal(ByVal iUniqueNumber As Long) As Boolean
        Dim dt As DataTable
        Dim bResult As Boolean = False
        Dim dr As DataRow
        Dim lSQL As String

        Try
            dt = New DataTable
            ' The null-replacement function named by GetIsNullForSQL maps a NULL LockForReversal
            ' to 0, so rows never locked and rows unlocked with 0 both qualify, while a row locked
            ' with 1 yields no result.
            lSQL = "Select " & dbHelper.GetFieldNames(Me.TableName) & " from TRNNETCLUB where uniquenumber = " & iUniqueNumber & " and " & Me.GetIsNullForSQL() & "(LockForReversal,0)=0"
            dt = OpenDataTable(lSQL, Me.TableName, True)
            ' The reset runs before the row check so that a miss never leaves values from an
            ' earlier call in the fields.
            InitializeValues()

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    ' Only the first row is used if the number matches several.
                    dr = dt.Rows(0)

                    ' Nullable columns fall back to 0 or an empty string; trndate, uniquenumber
                    ' and entrytime are assigned directly, so a null in any of them raises an
                    ' exception that the Catch rethrows.
                    Auto = IIf(IsDBNull(dr.Item("auto")), 0, dr.Item("auto"))
                    TrnDate = dr.Item("trndate")
                    UniqueNumber = dr.Item("uniquenumber")
                    TDBatchNumber = IIf(IsDBNull(dr.Item("tdbatchnumber")), 0, dr.Item("tdbatchnumber"))
                    ScrollId = IIf(IsDBNull(dr.Item("scrollid")), 0, dr.Item("scrollid"))
                    Amount = IIf(IsDBNull(dr.Item("amount")), 0, dr.Item("amount"))
                    Particulars = IIf(IsDBNull(dr.Item("particulars")), "", dr.Item("particulars"))
                    OrgCRDR = IIf(IsDBNull(dr.Item("orgcrdr")), 0, dr.Item("orgcrdr"))
                    OrgBankID = IIf(IsDBNull(dr.Item("orgbankid")), 0, dr.Item("orgbankid"))
                    OrgBankName = IIf(IsDBNull(dr.Item("orgbankname")), "", dr.Item("orgbankname"))
                    OrgBranchID = IIf(IsDBNull(dr.Item("orgbranchid")), 0, dr.Item("orgbranchid"))
                    OrgBranchName = IIf(IsDBNull(dr.Item("orgbranchname")), "", dr.Item("orgbranchname"))
                    RespBankID = IIf(IsDBNull(dr.Item("respbankid")), 0, dr.Item("respbankid"))
                    RespBankName = IIf(IsDBNull(dr.Item("respbankname")), "", dr.Item("respbankname"))
                    RespBranchID = IIf(IsDBNull(dr.Item("respbranchid")), 0, dr.Item("respbranchid"))
                    RespBranchName = IIf(IsDBNull(dr.Item("respbranchname")), "", dr.Item("respbranchname"))
                    OrgUser = IIf(IsDBNull(dr.Item("orguser")), 0, dr.Item("orguser"))
                    Status = IIf(IsDBNull(dr.Item("status")), 0, dr.Item("status"))
                    EntryTime = dr.Item("entrytime")
                    ReversalNumber = IIf(IsDBNull(dr.Item("reversalnumber")), 0, dr.Item("reversalnumber"))
                    ReversalAuto = IIf(IsDBNull(dr.Item("reversalauto")), 0, dr.Item("reversalauto"))
                    If IsDBNull(dr.Item("reversaltime")) Then
                        ReversalTime = Nothing
                    Else
                        ' A non-null value that is not a date leaves ReversalTime at the Nothing
                        ' set by InitializeValues.
                        If IsDate(dr.Item("reversaltime")) Then
                            ReversalTime = CDate(dr.Item("reversaltime"))
                        End If
                    End If
                    bResult = True
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        Finally
            ' Clears and disposes the table whether or not the load succeeded.
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
            End If
            dt = Nothing
            dr = Nothing
            lSQL = ""
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Loads the first row for this UniqueNumber regardless of the lock flag, optionally narrowed
    ''' to one transaction date. Fields are reset first, and the result is True only when a row was
    ''' found.
    ''' </summary>
    Public Function GetRecord(ByVal iUniqueNumber As Long, Optional ByVal mTrnDate As Object = Nothing) As Boolean
        Dim dt As DataTable
        Dim bResult As Boolean = False
        Dim dr As DataRow
        Dim lSQL As String

        Try
            dt = New DataTable
            ' Three cases: Nothing and a value whose ToString is empty both search by number only,
            ' while any other value goes through CDate and adds a TrnDate equality test, e.g.
            ' mTrnDate = "" gives the number-only query and a Date adds the formatted date
            ' literal.
            If mTrnDate Is Nothing Then
                lSQL = "Select " & dbHelper.GetFieldNames(Me.TableName) & " from TRNNETCLUB where uniquenumber = " & iUniqueNumber
            ElseIf Not mTrnDate.ToString = "" Then
                lSQL = "Select " & dbHelper.GetFieldNames(Me.TableName) & " from TRNNETCLUB where uniquenumber = " & iUniqueNumber & " And TrnDate = '" & CDate(mTrnDate).ToString(SQLDATEFORMAT(False)) & "'"
            Else
                lSQL = "Select " & dbHelper.GetFieldNames(Me.TableName) & " from TRNNETCLUB where uniquenumber = " & iUniqueNumber
            End If

            dt = OpenDataTable(lSQL, Me.TableName, True)
            InitializeValues()

            If dt IsNot Nothing Then
                If dt.Rows.Count > 0 Then
                    dr = dt.Rows(0)

                    Auto = IIf(IsDBNull(dr.Item("auto")), 0, dr.Item("auto"))
                    TrnDate = dr.Item("trndate")
                    UniqueNumber = dr.Item("uniquenumber")
                    TDBatchNumber = IIf(IsDBNull(dr.Item("tdbatchnumber")), 0, dr.Item("tdbatchnumber"))
                    ScrollId = IIf(IsDBNull(dr.Item("scrollid")), 0, dr.Item("scrollid"))
                    Amount = IIf(IsDBNull(dr.Item("amount")), 0, dr.Item("amount"))
                    Particulars = IIf(IsDBNull(dr.Item("particulars")), "", dr.Item("particulars"))
                    OrgCRDR = IIf(IsDBNull(dr.Item("orgcrdr")), 0, dr.Item("orgcrdr"))
                    OrgBankID = IIf(IsDBNull(dr.Item("orgbankid")), 0, dr.Item("orgbankid"))
                    OrgBankName = IIf(IsDBNull(dr.Item("orgbankname")), "", dr.Item("orgbankname"))
                    OrgBranchID = IIf(IsDBNull(dr.Item("orgbranchid")), 0, dr.Item("orgbranchid"))
                    OrgBranchName = IIf(IsDBNull(dr.Item("orgbranchname")), "", dr.Item("orgbranchname"))
                    RespBankID = IIf(IsDBNull(dr.Item("respbankid")), 0, dr.Item("respbankid"))
                    RespBankName = IIf(IsDBNull(dr.Item("respbankname")), "", dr.Item("respbankname"))
                    RespBranchID = IIf(IsDBNull(dr.Item("respbranchid")), 0, dr.Item("respbranchid"))
                    RespBranchName = IIf(IsDBNull(dr.Item("respbranchname")), "", dr.Item("respbranchname"))
                    OrgUser = IIf(IsDBNull(dr.Item("orguser")), 0, dr.Item("orguser"))
                    Status = IIf(IsDBNull(dr.Item("status")), 0, dr.Item("status"))
                    EntryTime = dr.Item("entrytime")
                    ReversalNumber = IIf(IsDBNull(dr.Item("reversalnumber")), 0, dr.Item("reversalnumber"))
                    ReversalAuto = IIf(IsDBNull(dr.Item("reversalauto")), 0, dr.Item("reversalauto"))
                    If IsDBNull(dr.Item("reversaltime")) Then
                        ReversalTime = Nothing
                    Else
                        If IsDate(dr.Item("reversaltime")) Then
                            ReversalTime = CDate(dr.Item("reversaltime"))
                        End If
                    End If

                    bResult = True
                End If
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        Finally
            If dt IsNot Nothing Then
                dt.Rows.Clear()
                dt.Dispose()
            End If
            dt = Nothing
            dr = Nothing
            lSQL = ""
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Confirms the row exists through GetRecord with no date filter, then sets its ReversalAuto on
    ''' the IBB database and returns True; when no row is found it returns False without updating.
    ''' As a side effect every field is overwritten with the loaded row, and ReversalNumber and
    ''' ReversalTime in the table are left as they are. Exceptions are rethrown via LANVOVEXError.
    ''' </summary>
    Public Function MarkReversed(ByVal iUniqueNumber As Long, ByVal reversalauto As Integer) As Boolean
        Try
            Dim bResult As Boolean
            bResult = GetRecord(iUniqueNumber)
            If bResult Then
                Dim sSql As String
                ' The update matches every row with this UniqueNumber, not only the first one
                ' GetRecord loaded.
                sSql = "update TRNNETCLUB set ReversalAuto=" & reversalauto & " where UniqueNumber=" & iUniqueNumber
                ExecuteQuery(sSql, True, Enums.Database.IBB)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "MarkReversed", gModuleName, True)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Defaults applied by both readers before they fill from a row; the two dates default to today
    ''' rather than an empty date, so a failed read leaves today's date in TrnDate and EntryTime.
    ''' </summary>
    Private Sub InitializeValues()
        Auto = 0
        TrnDate = Date.Today
        UniqueNumber = 0
        TDBatchNumber = 0
        ScrollId = 0
        Amount = 0
        Particulars = ""
        OrgCRDR = 0
        OrgBankID = 0
        OrgBankName = ""
        OrgBranchID = 0
        OrgBranchName = ""
        RespBankID = 0
        RespBankName = ""
        RespBranchID = 0
        RespBranchName = ""
        OrgUser = 0
        Status = 0
        EntryTime = Date.Today
        ReversalNumber = 0
        ReversalAuto = 0
        ReversalTime = Nothing
        LockForReversal = 0
    End Sub
End Class
