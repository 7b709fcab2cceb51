''' <summary>
''' Reads and writes the global settings in BankParameters. Most queries have no WHERE clause, so
''' the reads take the row that comes back and the updates change every row. Every failure is
''' rethrown through LANVOVEXError with the method name and gModuleName.
''' </summary>
Public Class dBankParameters
    Inherits DataCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError by every method here, so a rethrown error carries this
    ''' class's identity beside the method name.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBankParameters"
    ''' <summary>
    ''' Used both to build the default column list for GetRecord and as the name given to the
    ''' DataTable that OpenDataTable returns.
    ''' </summary>
    Private Const TableName As String = "BankParameters"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns a DataTable either from the caller's own SQL or from a default one-row select of
    ''' every BankParameters column. The caller can then edit that table and hand it back to
    ''' InsertUpdateRecord.
    ''' </summary>
    Public Function GetRecord(Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSQL As String
            ' With no query passed, the SQL Server form is built first. It uses TOP 1 together
            ' with the field list that dbHelper gives for the table.
            If IsNothing(sQuery) Then
                sSQL = "Select TOP 1 " & dbHelper.GetFieldNames(TableName) & " From BankParameters"
            Else
                ' A supplied query runs as given, with no row limit and no per-database rewriting.
                ' The caller must write SQL that suits the current database.
                sSQL = sQuery
            End If
            ' On Oracle the default select is rebuilt when no query is passed in sQuery.
            ' rowNum < 2 limits the result to one row, as TOP 1 does on
            ' SQL Server.
            If IsNothing(sQuery) AndAlso DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = dbHelper.GetSelectQuery(TableName) & " where rowNum < 2"
            End If
            ' Passing TableName names the returned table. An edited copy of it can go back through
            ' InsertUpdateRecord.
            Return Me.OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes the changes held in a DataTable, normally one from GetRecord, back through the base
    ''' UpdateDataTable. Its Boolean result is passed on unchanged.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return Me.UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Reads the base currency code with no WHERE clause, so the first row returned is the one that
    ''' counts.
    ''' </summary>
    Public Function GetBaseCurrencyCode() As String
        Dim obj As Object
        Dim strSQL As String
        Try
            strSQL = "select basecurrency from BankParameters"
            obj = ExecuteScalar(strSQL)
            ' ExecuteScalar gives Nothing when the table has no rows. That case becomes an empty
            ' string rather than an error.
            If IsNothing(obj) Then
                Return ""
            Else
                Return obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseCurrencyCode", gModuleName)
        Finally
            strSQL = Nothing : obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs any scalar SQL the caller supplies through the base ExecuteScalar. It only adds this
    ''' module's error wrapping.
    ''' </summary>
    Public Function ExecuteScalarAtData(ByVal strSql As String) As Object
        Try
            Return ExecuteScalar(strSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ExecuteScalarAtData", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Delegates to the base class. Its only job here is to tag a failure with this module and
    ''' method name.
    ''' </summary>
    Public Function GetBankNature() As Int16
        Try

            Return MyBase.getBankNature()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBankNature", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Flag is True only when CustCrLine holds exactly 1. Null, 0 or any other value such as 2
    ''' gives False.
    ''' </summary>
    Public Function CustomerCreditLineYesNo() As Boolean
        Dim obj As Object
        Try
            ' Each database gets its own null-replacement function, isnull on SQL Server and nvl
            ' otherwise, so a null column comes back as 0.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                obj = ExecuteScalar("select isnull(CustCrLine,0) from BANKPARAMETERS")
            Else
                obj = ExecuteScalar("select nvl(CustCrLine,0) from BANKPARAMETERS")
            End If

            ' Nothing means the table has no rows, and DBNull is checked as well. Both cases are
            ' settled before CShort runs, so neither can raise a cast error.
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustomerCreditLineYesNo", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Reads OnlineVoucherPrint from the first returned row. Null or 0 means not allowed, and any
    ''' other value means allowed.
    ''' </summary>
    Public Function OnlineVoucherPrintAllow() As Boolean
        Dim dtBank As DataTable = Nothing
        Try
            dtBank = OpenDataTable("select OnlineVoucherPrint from BANKPARAMETERS")
            ' With no rows the function name is never assigned, so the function returns its
            ' Boolean default of False.
            If dtBank.Rows.Count > 0 Then
                ' OrElse stops the comparison with 0 when the value is DBNull. Comparing DBNull to
                ' a number would throw.
                OnlineVoucherPrintAllow = IIf(IsDBNull(dtBank.Rows(0)("OnlineVoucherPrint")) OrElse dtBank.Rows(0)("OnlineVoucherPrint") = 0, False, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OnlineVoucherPrintAllow", gModuleName)
        Finally
            dtBank = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as OnlineVoucherPrintAllow, but on DPChkRenewal. An empty table again
    ''' gives the default False.
    ''' </summary>
    Public Function CheckDPRenewal() As Boolean
        Dim dtBank As DataTable = Nothing
        Try
            dtBank = OpenDataTable("select DPChkRenewal from BANKPARAMETERS")
            If dtBank.Rows.Count > 0 Then
                CheckDPRenewal = IIf(IsDBNull(dtBank.Rows(0)("DPChkRenewal")) OrElse dtBank.Rows(0)("DPChkRenewal") = 0, False, True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDPRenewal", gModuleName)
        Finally
            dtBank = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns LimitGracePeriod as an Integer. A null column or an empty table both give 0.
    ''' </summary>
    Public Function GetLimitGracePeriod() As Integer
        Dim result As Object
        Dim pvar As Integer = 0
        Try
            result = ExecuteScalar("SELECT LimitGracePeriod FROM BANKPARAMETERS")
            ' When the table is empty, result is Nothing rather than DBNull. That makes this test
            ' true, and assigning Nothing to an Integer gives 0.
            If Not IsDBNull(result) Then
                pvar = result
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitGracePeriod", gModuleName)
        Finally
            result = Nothing
        End Try
        Return pvar
    End Function
    ''' <summary>
    ''' True only when UseReportServer is exactly 1. A null column, 0, or a value such as 2 gives
    ''' False.
    ''' </summary>
    Public Function IsReportingServerEnable() As Boolean
        Dim result As Object

        Dim ret As Boolean = False
        Dim strSQL As String
        Try
            strSQL = "SELECT UseReportServer FROM BankParameters"
            result = ExecuteScalar(strSQL)
            ' AndAlso keeps CInt from running on DBNull. An empty table yields Nothing, which CInt
            ' turns into 0, so the result is False.
            If (Not IsDBNull(result)) AndAlso CInt(result) = 1 Then
                ret = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReportingServerEnable", gModuleName)
        Finally
            result = Nothing
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Same rule as IsReportingServerEnable, but on UseMobileServer: only the value 1 counts as
    ''' enabled.
    ''' </summary>
    Public Function IsMobileServerEnable() As Boolean
        Dim result As Object

        Dim ret As Boolean = False
        Dim strSQL As String
        Try
            strSQL = "SELECT UseMobileServer FROM BankParameters"
            result = ExecuteScalar(strSQL)
            If (Not IsDBNull(result)) AndAlso CInt(result) = 1 Then
                ret = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsMobileServerEnable", gModuleName)
        Finally
            result = Nothing
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' True only when AllowInCompleteTrfBatch is exactly 1. Null, 0 or an empty table gives False.
    ''' </summary>
    Public Function AllowInCompleteTransferBatch() As Boolean
        Dim result As Object
        Dim ret As Boolean = False
        Try
            result = ExecuteScalar("SELECT AllowInCompleteTrfBatch FROM BankParameters")
            If (Not IsDBNull(result)) AndAlso CInt(result) = 1 Then
                ret = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AllowInCompleteTransferBatch", gModuleName)
        Finally
            result = Nothing
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Returns the raw NotDispIntProVch number, not a Boolean. Callers interpret the value; null
    ''' gives 0.
    ''' </summary>
    Public Function GetNotDispIntProVch() As Integer
        Dim ret As Integer
        Dim result As Object
        Try
            ret = 0

            result = ExecuteScalar("SELECT NotDispIntProVch FROM BankParameters")
            If (Not IsDBNull(result)) Then
                ret = CInt(result)
            End If
            Return ret
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNotDispIntProVch", gModuleName)
        Finally
            result = Nothing
        End Try
    End Function
    ''' <summary>
    ''' All three values come back through ByRef arguments from one query. Rows(0) assumes at least
    ''' one row exists. With none, the index error is rethrown through LANVOVEXError. When no
    ''' exception is raised the return value is always True.
    ''' </summary>
    Public Function GetDPChekingDetails(ByRef blnDPChkCondition As Boolean, ByRef blnStockChkCondition As Boolean, ByRef pLimitGracePeriod As Integer) As Boolean
        Dim dtTemp As DataTable
        Try
            dtTemp = OpenDataTable("SELECT DPChkRenewal, LimitGracePeriod, DPChkStockRenewal FROM BANKPARAMETERS")
            ' OrElse skips the comparison with 0 when the value is DBNull. A null flag is
            ' therefore treated as off instead of throwing.
            If IsDBNull(dtTemp.Rows(0)("DPChkRenewal")) OrElse dtTemp.Rows(0)("DPChkRenewal") = 0 Then
                blnDPChkCondition = False
            Else
                blnDPChkCondition = True
            End If
            If IsDBNull(dtTemp.Rows(0)("LimitGracePeriod")) Then
                pLimitGracePeriod = 0
            Else
                ' LimitGracePeriod is converted implicitly to Integer on assignment. A value
                ' outside the Integer range throws, and the error is rethrown through
                ' LANVOVEXError.
                pLimitGracePeriod = dtTemp.Rows(0)("LimitGracePeriod")
            End If
            If IsDBNull(dtTemp.Rows(0)("DPChkStockRenewal")) OrElse dtTemp.Rows(0)("DPChkStockRenewal") = 0 Then
                blnStockChkCondition = False
            Else
                blnStockChkCondition = True
            End If
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDrawingPowerChekingDetails", gModuleName)
        Finally
            dtTemp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True only when emptycashier is exactly 1 after nulls are replaced with 0.
    ''' </summary>
    Public Function GetEmptyCashier() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            ' GetIsNullForSQL supplies the null-replacement function name for the current
            ' database. The same select text then works on both database types.
            strSql = "select " & GetIsNullForSQL() & "(emptycashier,0) from bankparameters"
            obj = ExecuteScalar(strSql)
            If IsNothing(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEmptyCashier", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The result is the inverse of the DoNotReverseDeletedChqBook column. Reversal is allowed
    ''' unless that column holds a positive number.
    ''' </summary>
    Public Function ReverseDeletedChequeBookToStock() As Boolean
        Dim result As Object
        ' Starts as True, so a null column or an empty table still allows reversal. For an empty
        ' table, CInt(Nothing) is 0, which is not positive.
        Dim ret As Boolean = True
        Try
            result = ExecuteScalar("SELECT DoNotReverseDeletedChqBook FROM BankParameters")
            If (Not IsDBNull(result)) Then
                ' Only values greater than 0 turn reversal off. For example, 1 gives False, while
                ' 0 or -1 leaves True.
                If CInt(result) > 0 Then
                    ret = False
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseDeletedChequeBookToStock", gModuleName)
        Finally
            result = Nothing
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' True only when TellerGLAcEntryReqd is exactly 1 after null replacement. Oracle uses nvl and
    ''' every other database uses isnull.
    ''' </summary>
    Public Function IsTellerGlEntryReq() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select  nvl(TellerGLAcEntryReqd,0) from bankparameters"
            Else
                strSql = "select  isnull(TellerGLAcEntryReqd,0) from bankparameters"
            End If
            obj = ExecuteScalar(strSql)
            If IsNothing(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsTellerGlEntryReq", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns TDCASHLimit as a Decimal. A null column or an empty table gives 0.
    ''' </summary>
    Public Function GetTDCashLimit() As Decimal
        Dim obj As Object
        Dim strSql As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select  nvl(TDCASHLimit,0) from bankparameters"
            Else
                strSql = "select  isnull(TDCASHLimit,0) from bankparameters"
            End If
            obj = ExecuteScalar(strSql)
            If IsNothing(obj) Then
                Return 0
            Else
                Return CDec(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDCashLimit", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw NPAIntvoucherNotReq value as a Byte. A stored value outside 0 to 255 makes
    ''' CByte throw, and that error is rethrown.
    ''' </summary>
    Public Function GetNPAIntVchGenReq() As Byte
        Dim obj As Object
        Dim strSql As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = "select  nvl(NPAIntvoucherNotReq,0) from bankparameters"
            Else
                strSql = "select  isnull(NPAIntvoucherNotReq,0) from bankparameters"
            End If
            obj = ExecuteScalar(strSql)
            If IsNothing(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPAIntVchGenReq", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the raw DormantNotAllowed value as a Short rather than a Boolean. Callers decide how
    ''' to read it; null or no row gives 0.
    ''' </summary>
    Public Function IsDormantOprationNotAllowed() As Short
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(DormantNotAllowed,0) from bankparameters"
            obj = ExecuteScalar(strSql)
            ' DBNull can still arrive despite the null replacement, for instance from a driver. It
            ' is mapped to 0 so CShort never sees it.
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                obj = 0
            End If
            Return CShort(obj)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDormantOprationNotAllowed", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' True only when SigWithCust is exactly 1. Any other stored value, or no row at all, gives
    ''' False.
    ''' </summary>
    Public Function IsSigWithCust() As Boolean
        Dim obj As Object
        Try

            obj = ExecuteScalar("select  " & GetIsNullForSQL() & "(SigWithCust,0) from bankparameters")
            If IsNothing(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSigWithCust", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns photosignsizelmt as an Integer, with 0 when unset. Any unit applied to the number is
    ''' decided by callers.
    ''' </summary>
    Public Function GetMaxSizeToUploadPhotoSign() As Integer
        Dim obj As Object
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                obj = ExecuteScalar("select isnull(photosignsizelmt,0) from BANKPARAMETERS")
            Else
                obj = ExecuteScalar("select nvl(photosignsizelmt,0) from BANKPARAMETERS")
            End If
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CInt(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxsizetoUploadPhotoSign", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' On True, the ByRef date holds YearEndDate. On False (null column or no row), the caller's
    ''' variable is left unchanged.
    ''' </summary>
    Public Function GetYearEndDate(ByRef dtYearendDate As Date) As Boolean
        Dim obj As Object
        Try
            obj = ExecuteScalar("select YearEndDate from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return False
            Else
                dtYearendDate = CDate(obj)
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetYearEndDate", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Adds one Processtime row for a process start and returns its auto number. UpdateProcessTime
    ''' later uses that number to stamp the end time.
    ''' </summary>
    Public Function InsertProcessTime(ByVal intCode As Integer, ByVal strName As String) As Long
        Try
            Dim lngAuto As Long
            Dim obj As Object
            Dim sqlstr As String
            Try
                ' Takes the next number as max(auto)+1, with a null max replaced by 0. An empty
                ' table therefore gives 1; for example, max 41 gives 42.
                sqlstr = "select " & GetIsNullForSQL() & "(max(auto),0) +1  from Processtime"
                obj = ExecuteScalar(sqlstr)
                ' If the scalar still comes back empty, the same starting value of 1 is used.
                If Not IsDBNull(obj) AndAlso Not IsNothing(obj) Then
                    lngAuto = CLng(obj)
                Else
                    lngAuto = 1
                End If
                ' Values are positional: auto, code, name with quotes doubled, start time, and a
                ' null end time. Month names are formatted with en-US, giving text such as
                ' dd/Mon/yyyy HH:mm:ss in local machine time.
                sqlstr = "insert into Processtime values(" & CStr(lngAuto) & "," & intCode & ",'" & Replace(strName, "'", "''") & "','" & _
                    Now.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss") & "',null)"
                ExecuteQuery(sqlstr)
                Return lngAuto
            Catch ex As Exception
                Throw LANVOVEXError(ex, "InsertProcessTime", "DataCommon")
            Finally

            End Try
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Stamps EndTime on the Processtime row created by InsertProcessTime, matched by its auto
    ''' number. The same number is returned.
    ''' </summary>
    Public Function UpdateProcessTime(ByVal lngAuto As Long) As Long
        Try
            Dim sqlstr As String
            Try
                ' The timestamp uses the same dd/MMM/yyyy en-US pattern as InsertProcessTime, so
                ' start and end times are stored in one format.
                sqlstr = "Update Processtime set EndTime='" & Now.ToString("dd/MMM/yyyy", New System.Globalization.CultureInfo("en-US")) & " " & TimeOfDay.ToString("HH:mm:ss") & "' where auto=" & CStr(lngAuto)
                ExecuteQuery(sqlstr)
                Return lngAuto
            Catch ex As Exception
                Throw LANVOVEXError(ex, "InsertProcessTime", "DataCommon")
            Finally

            End Try
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the raw ScheduleNoAsPerMaster value as a Byte. Null or no row gives 0; a value above
    ''' 255 makes CByte throw.
    ''' </summary>
    Public Function IsScheduleAsperMaster() As Byte
        Dim obj As Object
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                obj = ExecuteScalar("select isnull(ScheduleNoAsPerMaster,0) from BANKPARAMETERS")
            Else
                obj = ExecuteScalar("select nvl(ScheduleNoAsPerMaster,0) from BANKPARAMETERS")
            End If
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMaxsizetoUploadPhotoSign", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the raw CheckBalForPendChrg value as a Byte, with 0 when unset.
    ''' </summary>
    Public Function CheckBalanceForPendingCharges() As Byte
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(CheckBalForPendChrg,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckBalanceForPendingCharges", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the raw AckForTelToTelTrf value as a Byte, with 0 when unset.
    ''' </summary>
    Public Function AcknowledgeReqForTellerToTeller() As Byte
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(AckForTelToTelTrf,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AcknowledgeReqForTellerToTeller", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Unlike the flags that compare with 1, any nonzero TreasuryDayEndApplicable counts as True.
    ''' For example, 2 gives True.
    ''' </summary>
    Public Function GetTreasuryDayEndApplicable() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(TreasuryDayEndApplicable,0) from bankparameters"
            obj = ExecuteScalar(strSql)

            ' With no rows, obj is Nothing and CInt(Nothing) is 0, so an empty table reads as not
            ' applicable instead of throwing.
            If CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTreasuryDayEndApplicable", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets TreasurySystemLock to 1 on every row, because there is no WHERE clause.
    ''' CheckTreasuryDayEnd then reports the lock as set.
    ''' </summary>
    Public Function SetTreasurySystemLock() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "update bankparameters set TreasurySystemLock = 1"
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetTreasurySystemLock", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True either when treasury day-end does not apply or when TreasurySystemLock is
    ''' nonzero. False means it applies and the lock is not yet set.
    ''' </summary>
    Public Function CheckTreasuryDayEnd() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            ' The applicability flag is checked first, so when treasury day-end does not apply the
            ' lock column is never read.
            If GetTreasuryDayEndApplicable() Then
                strSql = "select " & GetIsNullForSQL() & "(TreasurySystemLock,0) from bankparameters"
                obj = ExecuteScalar(strSql)
                If CInt(obj) = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                ' Not applicable is reported as True, the same answer as a set lock. Callers
                ' cannot tell the two cases apart from this result.
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckTreasuryDayEnd", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Any nonzero IsMasLIVe counts as True. Null or an empty table gives False through CInt of 0
    ''' or Nothing.
    ''' </summary>
    Public Function IsMasLive() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(IsMasLIVe,0) from bankparameters"
            obj = ExecuteScalar(strSql)

            If CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsMasLive", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same rule as GetTreasuryDayEndApplicable, applied to ForexDayEndApplicable: nonzero means
    ''' applicable.
    ''' </summary>
    Public Function GetForexDayEndApplicable() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(ForexDayEndApplicable,0) from bankparameters"
            obj = ExecuteScalar(strSql)

            If CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetForexDayEndApplicable", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes ForexSystemLock = 1 to every BankParameters row. That is the value CheckForexDayEnd
    ''' treats as set.
    ''' </summary>
    Public Function SetForexSystemLock() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "update bankparameters set ForexSystemLock = 1"
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetForexSystemLock", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when forex day-end does not apply, or when it applies and ForexSystemLock is
    ''' nonzero. Otherwise it returns False.
    ''' </summary>
    Public Function CheckForexDayEnd() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            If GetForexDayEndApplicable() Then
                strSql = "select " & GetIsNullForSQL() & "(ForexSystemLock,0) from bankparameters"
                obj = ExecuteScalar(strSql)
                If CInt(obj) = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckForexDayEnd", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nonzero CAMSDayEndApplicable means applicable. Null or no row means not applicable.
    ''' </summary>
    Public Function GetCamsDayEndApplicable() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(CAMSDayEndApplicable,0) from bankparameters"
            obj = ExecuteScalar(strSql)
            If CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCamsDayEndApplicable", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sets CAMSSystemLock to 1 on every row. ReleaseCamsSystemLock undoes this by writing 0.
    ''' </summary>
    Public Function SetCamsSystemLock() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "update bankparameters set CAMSSystemLock = 1"
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetCamsSystemLock", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Clears CAMSSystemLock to 0 on every row. While CAMS day-end applies, CheckCamsDayEnd then
    ''' returns False.
    ''' </summary>
    Public Function ReleaseCamsSystemLock() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "update bankparameters set CAMSSystemLock = 0"
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseCamsSystemLock", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns True when CAMS day-end does not apply or the CAMS lock is nonzero. False means it
    ''' applies and the lock is clear.
    ''' </summary>
    Public Function CheckCamsDayEnd() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            If GetCamsDayEndApplicable() Then
                strSql = "select " & GetIsNullForSQL() & "(CAMSSystemLock,0) from bankparameters"
                obj = ExecuteScalar(strSql)
                If CInt(obj) = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckCamsDayEnd", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Nonzero InsuranceDayEndApplicable means applicable. Null or no row means not applicable.
    ''' </summary>
    Public Function GetInsuranceDayEndApplicable() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(InsuranceDayEndApplicable,0) from bankparameters"
            obj = ExecuteScalar(strSql)
            If CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsuranceDayEndApplicable", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets InsuranceSystemLock to 1 on every row. This is paired with ReleaseInsuranceSystemLock,
    ''' which writes 0.
    ''' </summary>
    Public Function SetInsuranceSystemLock() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "update bankparameters set InsuranceSystemLock = 1"
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetInsuranceSystemLock", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears InsuranceSystemLock to 0 on every row. While insurance day-end applies,
    ''' CheckInsuranceDayEnd then returns False.
    ''' </summary>
    Public Function ReleaseInsuranceSystemLock() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "update bankparameters set InsuranceSystemLock = 0"
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseInsuranceSystemLock", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when insurance day-end does not apply or InsuranceSystemLock is nonzero. False
    ''' means it applies and the lock is clear.
    ''' </summary>
    Public Function CheckInsuranceDayEnd() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            If GetInsuranceDayEndApplicable() Then
                strSql = "select " & GetIsNullForSQL() & "(InsuranceSystemLock,0) from bankparameters"
                obj = ExecuteScalar(strSql)
                If CInt(obj) = 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckInsuranceDayEnd", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Opens a processlock row with status 0 and returns its auto number. CompleteLockProcess or
    ''' CompleteLockProcessByAuto later close it by setting status to 1.
    ''' </summary>
    Public Function LockProcess(ByVal intBranchCode As Integer, ByVal dtLockDate As DateTime, ByVal intOprCode As Integer, ByVal strOprDesc As String, ByVal Locktype As Integer, ByVal intOperator As Integer) As Long
        Dim lngAuto As Long
        Try
            ' The key is taken before the insert, so the returned number is exactly the auto
            ' stored in the new row.
            lngAuto = GetNextLockAuto()
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' Lock time comes from the database clock: sysdate on Oracle, GETDATE() otherwise.
                ' Quotes in the description are doubled so the literal stays valid.
                ExecuteQuery("insert into processlock(Auto,branchcode,LockDate,operationcode,operationdesc,locktype,locktime,LockedBy,status)values(" & CStr(lngAuto) & "," & CStr(intBranchCode) & ",'" & GetDateStringForSQL(dtLockDate) & "'," & CStr(intOprCode) & ",'" & Replace(strOprDesc, "'", "''") & "',1,sysdate," & intOperator & ",0)")
            Else
                ExecuteQuery("insert into processlock(Auto,branchcode,LockDate,operationcode,operationdesc,locktype,locktime,LockedBy,status)values(" & CStr(lngAuto) & "," & CStr(intBranchCode) & ",'" & GetDateStringForSQL(dtLockDate) & "'," & CStr(intOprCode) & ",'" & Replace(strOprDesc, "'", "''") & "',1,GETDATE()," & intOperator & ",0)")
            End If
            Return lngAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LockProcess", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Lists the open locks (status 0) for one branch, operation and lock date. An empty table
    ''' means no matching lock is open.
    ''' </summary>
    Public Function GetRecordLockProcess(ByVal intBranchCode As Integer, ByVal intOprCode As Integer, ByVal dtLockDate As DateTime) As DataTable
        Dim strSql As String
        Try
            strSql = "select * from processlock  where branchcode=" & CStr(intBranchCode) & " and OperationCode=" & CStr(intOprCode) _
                        & " and LockDate='" & GetDateStringForSQL(dtLockDate) & "' and status=0"
            Return OpenDataTable(strSql)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordLockProcess", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Closes one open lock only when branch, operation, date, status 0 and auto all match. Returns
    ''' True even if no row matched.
    ''' </summary>
    Public Function CompleteLockProcess(ByVal intBranchCode As Integer, ByVal intOprCode As Integer, ByVal dtLockDate As DateTime, ByVal lngAuto As Long) As Boolean
        Dim strSql As String
        Try
            strSql = "update processlock  set status =1  where branchcode=" & CStr(intBranchCode) & " and OperationCode=" & CStr(intOprCode) _
                        & " and LockDate='" & GetDateStringForSQL(dtLockDate) & "' and status=0 and auto=" & lngAuto
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CompleteLockProcess", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Closes the lock by auto alone, whatever its branch or current status. Returns True once the
    ''' update has run.
    ''' </summary>
    Public Function CompleteLockProcessByAuto(ByVal lngAuto) As Boolean
        Dim strSql As String
        Try
            strSql = "update processlock  set status =1  where auto=" & lngAuto
            ExecuteQuery(strSql)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CompleteLockProcessByAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Produces the next processlock key. Oracle draws it from SEQ_PROCESSLOCK; the other database
    ''' type uses an identity table.
    ''' </summary>
    Public Function GetNextLockAuto() As Long
        Try
            Dim obj As Object
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                obj = GetNextSequenceValue("SEQ_PROCESSLOCK")
            Else
                ' Both statements run in one batch on SQL Server, so SCOPE_IDENTITY returns the
                ' identity just created by this insert. The new processlockauto row exists only to
                ' generate that number.
                obj = ExecuteScalar("insert into processlockauto default values;select SCOPE_IDENTITY()")
            End If
            ' An empty scalar result gives 0 instead of throwing. A caller would then write 0 as
            ' the lock's auto.
            If IsNothing(obj) Then Return 0 Else Return CLng(obj)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextLockAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw DualAuthoReq value as a Byte, with 0 when unset.
    ''' </summary>
    Public Function IsDualAuthoReq() As Byte
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(DualAuthoReq,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDualAuthoReq", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the raw DualAuthoReqFORGLPLTRF value as a Byte, with 0 when unset.
    ''' </summary>
    Public Function IsDualAuthoReqFORGLPLTRF() As Byte
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(DualAuthoReqFORGLPLTRF,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDualAuthoReqFORGLPLTRF", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the account number only when this user has it as an active beneficiary (IsActive 1).
    ''' An empty table means it is not valid.
    ''' </summary>
    Public Function GetValidBeneficiary(ByVal lngAcno As Long, ByVal strUserId As String) As DataTable
        Dim strSql As String
        Try
            ' The account number is compared as a quoted string literal. The user id has its
            ' quotes doubled.
            strSql = "SELECT ACNO FROM IBBeneficiaryAccounts WHERE ACNO='" & lngAcno & "' AND USERID='" & Replace(strUserId, "'", "''") & "' And IsActive=1"
            Return Me.OpenDataTable(strSql)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidBeneficiary", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Adds a beneficiary row that is already active. It returns True once the insert runs, and a
    ''' failure is rethrown.
    ''' </summary>
    Public Function AddBeneficiary(ByVal strUserid As String, ByVal lngCustno As Long, ByVal lngAcno As Long, ByVal strFName As String, ByVal strLname As String, ByVal strEmailId As String) As Boolean
        Dim strSql As String
        Try
            ' The insert is positional: customer number, user id, account number, first name, last
            ' name, email, then 1 and 0. This order must match the IBBeneficiaryAccounts column
            ' order.
            strSql = "insert into  IBBeneficiaryAccounts values(" & lngCustno & ",'" & Replace(strUserid, "'", "''") & "'," & lngAcno & ",'" & Replace(strFName, "'", "''") & "','" & Replace(strLname, "'", "''") & "','" & Replace(strEmailId, "'", "''") & "',1,0)"
            ExecuteQuery(strSql)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddBeneficiary", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Overloads the base method of the same name and calls it directly. This only adds this
    ''' module's error wrapping.
    ''' </summary>
    Public Overloads Function GetValidChqPeriod() As Short
        Try
            Return MyBase.GetValidChqPeriod()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidChqPeriod", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes OfflineMode to every row, and only on SQL Server. The returned value is whatever
    ''' ExecuteQuery gives back.
    ''' </summary>
    Public Function SetOffLineMode(ByVal pDEStatus As Short) As Integer
        Try
            ' On any other database type no update runs, and the function returns its Integer
            ' default of 0.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.SQLServer Then
                ' Only 1 and 2 are stored as given. Any other input, for example 5, stores 0.
                If pDEStatus = 1 Then
                    Return ExecuteQuery("update BankParameters set OfflineMode = 1")
                ElseIf pDEStatus = 2 Then
                    Return ExecuteQuery("update BankParameters set OfflineMode = 2")
                Else
                    Return ExecuteQuery("update BankParameters set OfflineMode = 0")
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetOffLineMode", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Reads back the OfflineMode value that SetOffLineMode writes, with 0 when null or when there
    ''' is no row.
    ''' </summary>
    Public Function GetOffLineMode() As Short
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(OfflineMode,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CShort(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOffLineMode", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' True only when AMLOnline is exactly 1 after null replacement.
    ''' </summary>
    Public Function IsAMLOnLine() As Boolean
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(AMLOnline,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsAMLOnLine", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns SelfBankIBBCode as a Short, with 0 when unset. A stored value outside the Short
    ''' range makes CShort throw.
    ''' </summary>
    Public Function GetSelfBankIBBCode() As Short
        Dim obj As Object
        Try

            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(SelfBankIBBCode,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CShort(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSelfBankIBBCode", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the raw dualauthoReqForSuspTrn value as a Byte, with 0 when unset.
    ''' </summary>
    Public Function IsDualAuthoReqForSuspCust() As Byte
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(dualauthoReqForSuspTrn,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CByte(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDualAuthoReqForSuspCust", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Records, for the given date, the highest tdbatchnumber found so far in dailytransactions,
    ''' and returns that number.
    ''' </summary>
    Public Function InsertDayBeginLastTdbatchnumber(ByVal dtTrnDate As Date) As Long
        Dim result As Object
        Dim lngTDBatchNumber As Long
        Try
            lngTDBatchNumber = 0

            Dim sqlstr As String
            Try
                ' The max is taken over the whole table, not only the given date. An empty table
                ' gives 0 through null replacement.
                sqlstr = "select " & GetIsNullForSQL() & "(max(tdbatchnumber),0)   from dailytransactions"
                result = ExecuteScalar(sqlstr)
                If (Not IsDBNull(result) AndAlso Not IsNothing(result)) Then
                    lngTDBatchNumber = CLng(result)
                End If
                ' Insert values are positional: the date formatted by GetDateStringForSQL, then
                ' the batch number.
                sqlstr = "insert into DayBeginTDBatchNumber values('" & GetDateStringForSQL(dtTrnDate) & "'," & lngTDBatchNumber & ")"
                ExecuteQuery(sqlstr)
                Return lngTDBatchNumber
            Catch ex As Exception
                Throw LANVOVEXError(ex, "InsertDayBeginLastTdbatchnumber", gModuleName)
            Finally

            End Try
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Any nonzero ChangeRiskCategory counts as True. Null or no row gives False through CInt of 0
    ''' or Nothing.
    ''' </summary>
    Public Function CheckChangeRiskCategory() As Boolean
        Dim obj As Object
        Dim strSql As String
        Try
            strSql = "select " & GetIsNullForSQL() & "(ChangeRiskCategory,0) from bankparameters"
            obj = ExecuteScalar(strSql)

            If CInt(obj) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckChangeRiskCategory", gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the raw DEStatus value as a Short. UpdateDEStatus writes this same column.
    ''' </summary>
    Public Function CheckDayendStatus() As Short
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(DEStatus,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CShort(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDayendStatus", gModuleName)
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Returns the raw DEAlert value as a Short. UpdateDEAlertStatus writes this same column.
    ''' </summary>
    Public Function CheckDayendAlertStatus() As Short
        Dim obj As Object
        Try
            obj = ExecuteScalar("select " & GetIsNullForSQL() & "(DEAlert,0) from BANKPARAMETERS")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return 0
            Else
                Return CShort(obj)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDayendAlertStatus", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes the given value into DEAlert on every row, with no range check.
    ''' CheckDayendAlertStatus reads it back.
    ''' </summary>
    Public Function UpdateDEAlertStatus(ByVal pDEStatus As Short) As Boolean
        Try
            ExecuteQuery("update BankParameters set DEAlert = " & pDEStatus)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDEAlertStatus", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes the given value into DEStatus on every row, with no range check. CheckDayendStatus
    ''' reads it back.
    ''' </summary>
    Public Function UpdateDEStatus(ByVal pDEStatus As Short) As Boolean
        Try
            ExecuteQuery("update BankParameters set DEStatus = " & pDEStatus)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDEStatus", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' True only when StaticTerminals is exactly 1. Null or no row gives False.
    ''' </summary>
    Public Function IsStaticTerminals() As Boolean
        Dim obj As Object
        Try
            obj = ExecuteScalar("Select " & GetIsNullForSQL() & "(StaticTerminals,0)  From BankParameters")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsStaticTerminals", gModuleName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' True only when systemlock is exactly 1. Any other value, such as 2, reads as unlocked.
    ''' </summary>
    Public Function IsSystemLock() As Boolean
        Dim obj As Object
        Try
            obj = ExecuteScalar("Select " & GetIsNullForSQL() & "(systemlock,0)  From BankParameters")
            If IsNothing(obj) OrElse IsDBNull(obj) Then
                Return False
            ElseIf CShort(obj) = 1 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsSystemLock", gModuleName)
        Finally
        End Try
    End Function
End Class
