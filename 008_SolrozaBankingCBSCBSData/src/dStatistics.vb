' Reads and saves code-and-description lookup tables, choosing the table by an spStatictics value
' that TableName turns into a physical table name. Each method builds SQL text, with NVL for
' Oracle and ISNULL for SQL Server where they differ, and runs it through OpenDataTable,
' ExecuteQuery, ExecuteScalar or UpdateDataTable. Most tables keep one row per code per language.
' The en-US row is the base, and translated rows are joined to it on Code so the text falls back
' to English. A fixed set of tables has no language filter and is read by code alone.
' InsertUpdateRecord depends on GetRecordLang and GetAutoNo to decide and generate codes before it
' saves.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.Utilities

''' <summary>
''' The class declares no instance fields besides the module-name constant, so every call builds and
''' runs its own SQL from its arguments and the thread's UI culture.
''' </summary>
Public Class dStatistics : Inherits DataCommon
    ''' <summary>
    ''' Passed together with the method name to basGen.LANVOVEXError in every Catch block, so a
    ''' wrapped exception names this class; renaming it changes what those errors report.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dStatistics"
    ''' <summary>
    ''' Returns the rows of one code from the lookup table that StatCode selects. A supplied sQuery
    ''' is run unchanged and StatCode then only names the result; otherwise the WHERE clause depends
    ''' on which of three groups StatCode belongs to. Code is a Short and is widened with CInt
    ''' before it is concatenated.
    ''' </summary>
    Public Function GetRecord(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short, Optional ByRef sQuery As Object = Nothing, Optional ByVal langId As String = "") As DataTable
        Try

            Dim TblName As String, sQry As String
            ' A caller-supplied query overrides everything: Code and langId are then ignored.
            If IsNothing(sQuery) = True Then
                ' These tables are read by Code alone, without a language filter. A non-empty
                ' langId appends only a condition that is always true, so it returns the same rows
                ' as an empty one.
                If StatCode = iEnumClass.spStatictics.StateMaster Or StatCode = iEnumClass.spStatictics.RejectReasonMaster OrElse
                    StatCode = iEnumClass.spStatictics.IBBillPayCompany OrElse StatCode = iEnumClass.spStatictics.IBFeesPayInstitution OrElse
                    StatCode = iEnumClass.spStatictics.IBInsuranceCompany OrElse StatCode = iEnumClass.spStatictics.IBPilgrim OrElse
                    StatCode = iEnumClass.spStatictics.LoanGuarantee OrElse StatCode = iEnumClass.spStatictics.PatternMaster OrElse
                    StatCode = iEnumClass.spStatictics.IBCConditions OrElse
                    StatCode = iEnumClass.spStatictics.Designation OrElse StatCode = iEnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = iEnumClass.spStatictics.Classification OrElse StatCode = iEnumClass.spStatictics.Gender OrElse
                    StatCode = iEnumClass.spStatictics.MaritalStatus OrElse StatCode = iEnumClass.spStatictics.FateStatus OrElse
                    StatCode = iEnumClass.spStatictics.SocialStatus OrElse StatCode = iEnumClass.spStatictics.Residency OrElse
                    StatCode = iEnumClass.spStatictics.Employment OrElse StatCode = iEnumClass.spStatictics.EducationLevel OrElse
                    StatCode = iEnumClass.spStatictics.PostalCodes OrElse StatCode = iEnumClass.spStatictics.LegalForm OrElse
                    StatCode = iEnumClass.spStatictics.BusinessStatus OrElse StatCode = iEnumClass.spStatictics.IndustrySector OrElse
                    StatCode = iEnumClass.spStatictics.NegativeStatus OrElse StatCode = iEnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = iEnumClass.spStatictics.TransferStatus OrElse StatCode = iEnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = iEnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = iEnumClass.spStatictics.CollateralType OrElse StatCode = iEnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PhaseOfContract OrElse StatCode = iEnumClass.spStatictics.ContractStatus OrElse
                    StatCode = iEnumClass.spStatictics.CIBILRelation OrElse StatCode = iEnumClass.spStatictics.CIBILCurrency OrElse
                    StatCode = iEnumClass.spStatictics.FundSupporter Then
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & IIf(langId = "", "", " and 1 = 1")
                ElseIf StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                    ' DirectChargesMaster is keyed by ChargesNo rather than Code, the same column
                    ' that InsertUpdateRecord fills for it.
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE ChargesNo = " & CInt(Code) & IIf(langId = "", "", " and 1 = 1")
                Else
                    ' For the remaining tables a code can have one row per language. With langId
                    ' empty, every language row of the code comes back. With a value such as "
                    ' ar-sa", the text is trimmed, upper-cased, has its quotes doubled and is
                    ' compared with UPPER(LangId), so only that language's row is returned.
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & IIf(langId = "", "", " and upper(LangId)='" + langId.Trim().ToUpper().Replace("'", "''") + "'")
                End If
            Else
                ' CStr converts the Object parameter. The result table is still named from
                ' StatCode below.
                sQry = CStr(sQuery)
            End If
            TblName = TableName(StatCode)
            ' The table name becomes the name of the returned DataTable.
            GetRecord = OpenDataTable(sQry, TblName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Puts key values into the rows of rs and saves them with UpdateDataTable, returning its
    ''' Boolean. pEnUS and pCode choose how rows are numbered: both zero means a new entry whose
    ''' code must be generated, while pEnUS = 1 or a non-zero pCode attaches the rows to an existing
    ''' code. Only the rows of rs are changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef StatCode As iEnumClass.spStatictics, ByRef rs As DataTable, ByVal pEnUS As Integer, ByVal pCode As Integer) As Boolean
        Try
            Dim mCode As Double, mRow As DataRow
            ' First-save path for language-aware tables. It runs only when no code was given, rs
            ' has a LangId column, and GetRecordLang finds no en-US row under code 0.
            If pEnUS = 0 AndAlso pCode = 0 Then
                If rs.Columns.Contains("LangId") Then
                    ' Only when that lookup comes back empty are codes generated here and the
                    ' Select Case below skipped.
                    If GetRecordLang(StatCode, 0, "EN-US").Rows.Count = 0 Then
                        If StatCode = iEnumClass.spStatictics.FDRatePattern Then
                            ' Each branch asks for the next number with pSkipLangId True, so the
                            ' maximum is taken over the rows of every language, not just those of
                            ' the current UI culture.
                            mCode = GetAutoNo(StatCode, True)
                        ElseIf StatCode = iEnumClass.spStatictics.StateMaster Then
                            mCode = GetAutoNo(StatCode, True)
                        Else
                            mCode = GetAutoNo(StatCode, True)
                        End If
                        ' Only rows in the Added state are numbered, and they get consecutive
                        ' values. If the table's highest code is 14 and rs holds two new rows,
                        ' they get 15 and 16; rows already saved keep their codes.
                        For Each mRow In rs.Rows
                            If mRow.RowState = DataRowState.Added Then
                                ' DirectChargesMaster stores the generated number both in its key
                                ' ChargesNo and in Auto.
                                If StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                                    mRow("ChargesNo") = mCode
                                    mRow("Auto") = mCode
                                Else
                                    mRow("Code") = mCode
                                End If
                                mCode = mCode + 1
                            End If
                        Next
                        ' Jumps past the Select Case so the numbering just done is not
                        ' overwritten.
                        GoTo savedata
                    End If
                End If


            End If
            ' Reached whenever the block above did not jump to savedata: a code was given, rs has
            ' no LangId column, or an en-US row under code 0 exists.
            Select Case StatCode
                ' These tables take numbers starting at the next free code. mCode advances for
                ' every row, not only for added ones. With a table maximum of 7 and rs holding one
                ' unchanged row followed by one added row, the added row gets 9.
                Case iEnumClass.spStatictics.Category, iEnumClass.spStatictics.Vehicle, iEnumClass.spStatictics.Education, iEnumClass.spStatictics.IBBillPayCompany, iEnumClass.spStatictics.IBFeesPayInstitution, iEnumClass.spStatictics.IBPilgrim, iEnumClass.spStatictics.IBInsuranceCompany, iEnumClass.spStatictics.LoanGuarantee
                    mCode = GetAutoNo(StatCode, True)
                    For Each mRow In rs.Rows
                        ' Saved rows keep their codes, and a table without a Code column is left
                        ' unnumbered instead of raising an error.
                        If mRow.RowState = DataRowState.Added AndAlso mRow.Table.Columns.Contains("Code") Then
                            mRow("Code") = mCode
                        End If
                        mCode = mCode + 1
                    Next
                ' For these tables every row of rs gets the same code, whatever its state or
                ' language, so all translations of an entry share one key.
                Case iEnumClass.spStatictics.FDRatePattern, iEnumClass.spStatictics.SecurityNature, iEnumClass.spStatictics.Religion, iEnumClass.spStatictics.Caste, iEnumClass.spStatictics.SourceOfFund, iEnumClass.spStatictics.AcPurpose, iEnumClass.spStatictics.TransferReason, iEnumClass.spStatictics.AccountClosingReason, iEnumClass.spStatictics.ProfitSharing, iEnumClass.spStatictics.KPIFactor, iEnumClass.spStatictics.LifeStyle, iEnumClass.spStatictics.RatioAnalysis, iEnumClass.spStatictics.PatternMaster, iEnumClass.spStatictics.IBCConditions
                    If pEnUS = 0 AndAlso pCode = 0 Then
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                mRow("Code") = mCode
                            End If
                        Next
                    Else
                        ' With a supplied code or pEnUS set, every row gets pCode, which attaches
                        ' new language rows to an existing entry.
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                mRow("Code") = pCode
                            End If
                        Next
                    End If
                Case Else
                    ' pEnUS = 1 writes pCode into every row, even when pCode is 0.
                    If pEnUS = 1 Then
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                mRow("Code") = pCode
                            End If
                        Next
                    Else
                        ' Otherwise a non-zero pCode is kept. A zero pCode makes each row call
                        ' GetAutoNo across all languages separately, and that call reads only what
                        ' is already stored in the table.
                        For Each mRow In rs.Rows
                            If mRow.Table.Columns.Contains("Code") Then
                                If pCode = 0 Then
                                    mRow("Code") = GetAutoNo(StatCode, True)
                                Else
                                    mRow("Code") = pCode
                                End If
                            End If
                        Next
                    End If
            End Select
savedata:
            ' Every path ends here. UpdateDataTable writes rs back, and its result becomes the
            ' return value.
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Builds a lookup list for StatCode in one of three shapes chosen by pListOption: codes only
    ''' for editing, code plus display text for printing, and full rows for combo boxes. criteria is
    ''' raw SQL appended after a WHERE clause that already holds a condition, so it must begin with
    ''' AND; several branches do not append it. Any other pListOption leaves the result Nothing.
    ''' </summary>
    Public Function GetList(ByRef pListOption As EnumClass.myListOptions, ByRef StatCode As iEnumClass.spStatictics, Optional ByVal criteria As String = "") As DataTable
        Try
            Dim sQry As String = ""
            Dim strJoinPart As String = String.Empty
            Dim strOrderBy As String = String.Empty
            Dim langid As String = "en-US"
            ' The UI culture name of the current thread, for example "ar-SA", replaces the en-US
            ' default and decides which translation is joined in or filtered for.
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName

            If pListOption = EnumClass.myListOptions.LO_ForEditing Then

                ' Tables without language rows list every code they hold. StateMaster and
                ' DirectorMaster are the only ones here that also honour criteria.
                If StatCode = iEnumClass.spStatictics.StateMaster Or StatCode = iEnumClass.spStatictics.DirectorMaster Then
                    If criteria = "" Then
                        sQry = "SELECT Code FROM " & TableName(StatCode)
                    Else
                        sQry = "SELECT Code FROM " & TableName(StatCode) + " WHERE 1=1 " + criteria
                    End If

                ElseIf StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                    ' DirectChargesMaster returns its ChargesNo key, and AccountRecoverMaster
                    ' returns EmployeeCode under the alias Code. Neither branch appends criteria.
                    sQry = "SELECT ChargesNo FROM " & TableName(StatCode) & " WHERE 1=1 "

                ElseIf StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = "SELECT EmployeeCode as Code FROM " & TableName(StatCode) & " WHERE 1=1 "

                ElseIf StatCode = iEnumClass.spStatictics.RejectReasonMaster Or StatCode = iEnumClass.spStatictics.Designation OrElse
                    StatCode = iEnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = iEnumClass.spStatictics.Classification OrElse StatCode = iEnumClass.spStatictics.Gender OrElse
                    StatCode = iEnumClass.spStatictics.MaritalStatus OrElse StatCode = iEnumClass.spStatictics.FateStatus OrElse
                    StatCode = iEnumClass.spStatictics.SocialStatus OrElse StatCode = iEnumClass.spStatictics.Residency OrElse
                    StatCode = iEnumClass.spStatictics.Employment OrElse StatCode = iEnumClass.spStatictics.EducationLevel OrElse
                    StatCode = iEnumClass.spStatictics.PostalCodes OrElse StatCode = iEnumClass.spStatictics.LegalForm OrElse
                    StatCode = iEnumClass.spStatictics.BusinessStatus OrElse StatCode = iEnumClass.spStatictics.IndustrySector OrElse
                    StatCode = iEnumClass.spStatictics.NegativeStatus OrElse StatCode = iEnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = iEnumClass.spStatictics.TransferStatus OrElse StatCode = iEnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = iEnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = iEnumClass.spStatictics.CollateralType OrElse StatCode = iEnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PhaseOfContract OrElse StatCode = iEnumClass.spStatictics.ContractStatus OrElse
                    StatCode = iEnumClass.spStatictics.CIBILRelation OrElse StatCode = iEnumClass.spStatictics.CIBILCurrency OrElse
                    StatCode = iEnumClass.spStatictics.FundSupporter OrElse StatCode = iEnumClass.spStatictics.UtilityServiceTypes Then
                    ' The language-free tables list all their codes and ignore criteria.
                    sQry = "SELECT  Code FROM " & TableName(StatCode) & " WHERE 1=1 "
                Else
                    ' Multilingual tables list only their en-US rows, so each entry appears once
                    ' even when it has translations.
                    sQry = "SELECT Code FROM " & TableName(StatCode) & " WHERE UPPER(LangID)='EN-US' " & criteria
                End If

                If StatCode = iEnumClass.spStatictics.AccountType Then
                    sQry = sQry & " AND Basetype<>1  " ' for not to show forex account type
                End If

                ' Sorting uses each table's own key column, the same one the SELECT returns.
                If StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                    sQry = sQry & " ORDER BY ChargesNo "
                ElseIf StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = sQry & " ORDER BY EmployeeCode "
                Else
                    sQry = sQry & " ORDER BY Code "
                End If
                GetList = OpenDataTable(sQry, "", True)

            ElseIf pListOption = EnumClass.myListOptions.LO_ForPrinting Then

                ' In printing mode, strJoinPart becomes the column list. The NVL or ISNULL pairs
                ' prefer the translated row b and fall back to the en-US row a when no translation
                ' exists.
                If StatCode = iEnumClass.spStatictics.StateMaster Or StatCode = iEnumClass.spStatictics.DirectorMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.Name,a.Name) AS descr "
                    Else
                        strJoinPart = "a.code,ISNULL(b.Name,a.Name) AS descr "
                    End If
                ElseIf StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Missing charge text or a missing employee name is returned as an empty
                        ' string instead of NULL.
                        strJoinPart = "a.ChargesNo Code,NVL(a.Charges,'') AS Descr "
                    Else
                        strJoinPart = "a.ChargesNo Code,ISNULL(a.Charges,'') AS Descr "
                    End If
                ElseIf StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.EmployeeCode as Code,NVL(a.EmployeeName,'') AS descr "
                    Else
                        strJoinPart = "a.EmployeeCode as Code,ISNULL(a.EmployeeName,'') AS descr "
                    End If
                ElseIf StatCode = iEnumClass.spStatictics.TransferReason Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' TransferReason reads descr from its own row only, because its query
                        ' below has no translation join.
                        strJoinPart = "a.Code,NVL(a.descr,'') AS descr "
                    Else
                        strJoinPart = "a.Code as Code,ISNULL(a.descr,'') AS descr "
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.descr,a.descr) AS descr "
                    Else
                        strJoinPart = "a.code,ISNULL(b.descr,a.descr) AS descr "
                    End If
                End If

                ' The If blocks from here on run after the chain above. For tables whose text
                ' column has another name or that need extra columns, they replace the list it
                ' chose.
                If StatCode = iEnumClass.spStatictics.AccountType Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strJoinPart = "a.code,NVL(b.accountname,a.accountname) AS accountname "
                    Else
                        strJoinPart = "a.code,ISNULL(b.accountname,a.accountname) AS accountname "
                    End If
                End If

                If StatCode = iEnumClass.spStatictics.RejectionPMaster Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' RejectionPMaster keeps its description column name, with the translation
                        ' still preferred over the en-US text.
                        strJoinPart = "a.code,NVL(b.description,a.description) AS description"
                    Else
                        strJoinPart = "a.code,ISNULL(b.description,a.description) AS description"
                    End If
                End If

                If StatCode = iEnumClass.spStatictics.Branch Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Branch keeps its name column under the same name, again falling back to
                        ' the en-US row.
                        strJoinPart = "a.code,NVL(b.name,a.name) AS name "
                    Else
                        strJoinPart = "a.code,ISNULL(b.name,a.name) AS name "
                    End If
                End If

                If StatCode = iEnumClass.spStatictics.OperationType Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' OperationType also returns its Joint and Minor flags as Jt and Minr,
                        ' with NULL read as 0.
                        strJoinPart = "a.Code,NVL(b.descr,a.descr) AS descr ,NVL(a.Joint,0) As Jt,NVL(a.Minor,0) As Minr"
                    Else
                        strJoinPart = "a.Code,ISNULL(b.descr,a.descr) AS descr ,IsNull(a.Joint,0) As Jt,IsNull(a.Minor,0) As Minr"
                    End If
                End If
                If StatCode = iEnumClass.spStatictics.FDRatePattern Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' FDRatePattern adds its applicability, payout-frequency, staff,
                        ' senior-citizen and intind columns, taken from the en-US row a.
                        strJoinPart = "a.Code,NVL(b.descr,a.descr) AS descr ,a.Applicable,a.Monthly,a.Quarterly,a.HalfYearly,a.Yearly,a.Onmaturity,a.Staff,a.SeniorCitizen,a.intind "
                    Else
                        strJoinPart = "a.Code,ISNULL(b.descr,a.descr) AS descr ,a.Applicable,a.Monthly,a.Quarterly,a.HalfYearly,a.Yearly,a.Onmaturity,a.Staff,a.SeniorCitizen,a.intind "
                    End If
                End If
                If StatCode = iEnumClass.spStatictics.Country Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Country adds the currency code, the language, a localised Nationality
                        ' with en-US fallback, and NameLocal.
                        strJoinPart = "a.Code,NVL(b.descr,a.descr) AS descr,a.CurrencyCode,a.LangId,NVL(b.Nationality,a.Nationality) AS Nationality,a.NameLocal"
                    Else
                        strJoinPart = "a.Code,ISNULL(b.descr,a.descr) AS descr,a.CurrencyCode,a.LangId,IsNull(b.Nationality,a.Nationality) AS Nationality,a.NameLocal"
                    End If

                End If

                If StatCode = iEnumClass.spStatictics.StateMaster Then
                    ' StateMaster joins its table to itself on Code alone, with no language
                    ' condition. criteria is added only when it is non-empty.
                    sQry = "SELECT " & strJoinPart & " FROM " & TableName(StatCode) &
                            " a LEFT OUTER JOIN " & TableName(StatCode) & " b ON a.Code=b.Code "
                    If criteria <> "" Then
                        sQry = sQry & " WHERE 1=1 " & criteria
                    Else
                        sQry = sQry
                    End If
                ElseIf StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                    ' DirectChargesMaster and the branches below it, up to the final Else, read
                    ' table a alone with no translation join and do not append criteria.
                    sQry = "Select " & strJoinPart & " FROM " & TableName(StatCode) & " a "
                ElseIf StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = "Select a.code,a.descr FROM " & TableName(StatCode) & " a "

                ElseIf StatCode = iEnumClass.spStatictics.Designation OrElse StatCode = iEnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = iEnumClass.spStatictics.Classification OrElse StatCode = iEnumClass.spStatictics.Gender OrElse
                    StatCode = iEnumClass.spStatictics.MaritalStatus OrElse StatCode = iEnumClass.spStatictics.FateStatus OrElse
                    StatCode = iEnumClass.spStatictics.SocialStatus OrElse StatCode = iEnumClass.spStatictics.Residency OrElse
                    StatCode = iEnumClass.spStatictics.Employment OrElse StatCode = iEnumClass.spStatictics.EducationLevel OrElse
                    StatCode = iEnumClass.spStatictics.PostalCodes OrElse StatCode = iEnumClass.spStatictics.LegalForm OrElse
                    StatCode = iEnumClass.spStatictics.BusinessStatus OrElse StatCode = iEnumClass.spStatictics.IndustrySector OrElse
                    StatCode = iEnumClass.spStatictics.NegativeStatus OrElse StatCode = iEnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = iEnumClass.spStatictics.TransferStatus OrElse StatCode = iEnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = iEnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = iEnumClass.spStatictics.CollateralType OrElse StatCode = iEnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PhaseOfContract OrElse StatCode = iEnumClass.spStatictics.ContractStatus OrElse
                    StatCode = iEnumClass.spStatictics.CIBILRelation OrElse StatCode = iEnumClass.spStatictics.CIBILCurrency Then
                    ' The language-free tables print their code and descr directly.
                    sQry = "Select a.code,a.descr FROM " & TableName(StatCode) & " a "

                ElseIf StatCode = iEnumClass.spStatictics.RejectReasonMaster OrElse StatCode = iEnumClass.spStatictics.FundSupporter Then
                    sQry = "Select " & strJoinPart & " FROM " & TableName(StatCode) &
                           " a "
                ElseIf StatCode = iEnumClass.spStatictics.TransferReason Then
                    sQry = "Select " & strJoinPart & " FROM " & TableName(StatCode) &
                           " a "
                Else
                    ' Default printing query: one row per en-US entry, joined to the row with the
                    ' same Code in the current UI language. With UI culture ar-SA, code 3 shows
                    ' its ar-SA text if that row exists and its en-US text otherwise.
                    sQry = "SELECT " & strJoinPart & " FROM " & TableName(StatCode) &
                             " a LEFT OUTER JOIN " & TableName(StatCode) & " b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "' "
                    sQry = sQry & " WHERE UPPER(a.LangID)='EN-US' " & criteria
                End If

                If StatCode = iEnumClass.spStatictics.AccountType Then
                    ' The a. prefix is required here because the default printing query joins two
                    ' copies of the same table, and both have Basetype.
                    sQry = sQry & " AND a.Basetype<>1  " ' for not to show forex account type
                End If

                If StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                    sQry = sQry & " ORDER BY a.ChargesNo "
                ElseIf StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = sQry & " ORDER BY a.EmployeeCode "
                Else
                    ' Every printing query aliases its table as a, so the sort column is qualified
                    ' the same way.
                    sQry = sQry & " ORDER BY a.Code "
                End If

                GetList = OpenDataTable(sQry, "", True)

            ElseIf pListOption = EnumClass.myListOptions.LO_ForCombo Then

                ' strOrderBy holds a filter, not an ordering. It is appended after each half of
                ' the UNION built below, so for AccountType both halves exclude Basetype 1; for
                ' every other table it stays empty.
                If StatCode = iEnumClass.spStatictics.AccountType Then
                    strOrderBy = " AND Basetype<>1  " ' for not to show forex account type
                End If
                ' StateMaster, PatternMaster and IBCConditions return every row of their table
                ' with criteria applied.
                If StatCode = iEnumClass.spStatictics.StateMaster OrElse StatCode = iEnumClass.spStatictics.PatternMaster OrElse
                    StatCode = iEnumClass.spStatictics.IBCConditions Then
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  1 =1 " & criteria
                Else
                    If StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                        ' DirectChargesMaster returns at once with ChargesNo renamed to Code and
                        ' Charges renamed to Descr, without the UNION or any ordering.
                        sQry = "Select Auto,ChargesNo Code,Charges Descr,PLACNo,Opr,EntryTime,Status from " & TableName(StatCode)
                        GetList = OpenDataTable(sQry, "", True)
                        Exit Function
                    End If
                    If StatCode = iEnumClass.spStatictics.AccountRecoverMaster OrElse StatCode = iEnumClass.spStatictics.RejectReasonMaster OrElse
                        StatCode = iEnumClass.spStatictics.IBBillPayCompany OrElse StatCode = iEnumClass.spStatictics.IBFeesPayInstitution OrElse
                        StatCode = iEnumClass.spStatictics.IBInsuranceCompany OrElse StatCode = iEnumClass.spStatictics.IBPilgrim OrElse
                        StatCode = iEnumClass.spStatictics.LoanGuarantee OrElse
                        StatCode = iEnumClass.spStatictics.Designation OrElse StatCode = iEnumClass.spStatictics.RoleOfCustomer OrElse
                        StatCode = iEnumClass.spStatictics.Classification OrElse StatCode = iEnumClass.spStatictics.Gender OrElse
                        StatCode = iEnumClass.spStatictics.MaritalStatus OrElse StatCode = iEnumClass.spStatictics.FateStatus OrElse
                        StatCode = iEnumClass.spStatictics.SocialStatus OrElse StatCode = iEnumClass.spStatictics.Residency OrElse
                        StatCode = iEnumClass.spStatictics.Employment OrElse StatCode = iEnumClass.spStatictics.EducationLevel OrElse
                        StatCode = iEnumClass.spStatictics.PostalCodes OrElse StatCode = iEnumClass.spStatictics.LegalForm OrElse
                        StatCode = iEnumClass.spStatictics.BusinessStatus OrElse StatCode = iEnumClass.spStatictics.IndustrySector OrElse
                        StatCode = iEnumClass.spStatictics.NegativeStatus OrElse StatCode = iEnumClass.spStatictics.NoOfEmployees OrElse
                        StatCode = iEnumClass.spStatictics.TransferStatus OrElse StatCode = iEnumClass.spStatictics.TypeOfContract OrElse
                        StatCode = iEnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = iEnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                        StatCode = iEnumClass.spStatictics.CollateralType OrElse StatCode = iEnumClass.spStatictics.NegativeStatusOfContract OrElse
                        StatCode = iEnumClass.spStatictics.PhaseOfContract OrElse StatCode = iEnumClass.spStatictics.ContractStatus OrElse
                        StatCode = iEnumClass.spStatictics.CIBILRelation OrElse StatCode = iEnumClass.spStatictics.CIBILCurrency OrElse
                        StatCode = iEnumClass.spStatictics.FundSupporter OrElse StatCode = iEnumClass.spStatictics.UtilityServiceTypes Then
                        ' These tables take every row in the first half, with no language filter
                        ' and without criteria.
                        sQry = dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  1 = 1 "
                    Else
                        ' Other tables: the first half holds every row in the current UI language,
                        ' filtered by criteria.
                        sQry = dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE UPPER(LangID)='" & langid.ToUpper & "' " & criteria
                    End If
                End If
                sQry = sQry & strOrderBy
                ' UNION joins the first half to the fallback rows below and drops rows that are
                ' identical in both halves. Both halves select all columns of the same table, so
                ' their column lists line up.
                sQry = sQry & " UNION "

                If StatCode = iEnumClass.spStatictics.StateMaster Or StatCode = iEnumClass.spStatictics.RejectReasonMaster OrElse
                    StatCode = iEnumClass.spStatictics.IBBillPayCompany OrElse StatCode = iEnumClass.spStatictics.IBFeesPayInstitution OrElse
                    StatCode = iEnumClass.spStatictics.IBInsuranceCompany OrElse StatCode = iEnumClass.spStatictics.IBPilgrim OrElse
                    StatCode = iEnumClass.spStatictics.LoanGuarantee OrElse StatCode = iEnumClass.spStatictics.PatternMaster OrElse
                    StatCode = iEnumClass.spStatictics.IBCConditions OrElse
                    StatCode = iEnumClass.spStatictics.Designation OrElse StatCode = iEnumClass.spStatictics.RoleOfCustomer OrElse
                    StatCode = iEnumClass.spStatictics.Classification OrElse StatCode = iEnumClass.spStatictics.Gender OrElse
                    StatCode = iEnumClass.spStatictics.MaritalStatus OrElse StatCode = iEnumClass.spStatictics.FateStatus OrElse
                    StatCode = iEnumClass.spStatictics.SocialStatus OrElse StatCode = iEnumClass.spStatictics.Residency OrElse
                    StatCode = iEnumClass.spStatictics.Employment OrElse StatCode = iEnumClass.spStatictics.EducationLevel OrElse
                    StatCode = iEnumClass.spStatictics.PostalCodes OrElse StatCode = iEnumClass.spStatictics.LegalForm OrElse
                    StatCode = iEnumClass.spStatictics.BusinessStatus OrElse StatCode = iEnumClass.spStatictics.IndustrySector OrElse
                    StatCode = iEnumClass.spStatictics.NegativeStatus OrElse StatCode = iEnumClass.spStatictics.NoOfEmployees OrElse
                    StatCode = iEnumClass.spStatictics.TransferStatus OrElse StatCode = iEnumClass.spStatictics.TypeOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = iEnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                    StatCode = iEnumClass.spStatictics.CollateralType OrElse StatCode = iEnumClass.spStatictics.NegativeStatusOfContract OrElse
                    StatCode = iEnumClass.spStatictics.PhaseOfContract OrElse StatCode = iEnumClass.spStatictics.ContractStatus OrElse
                    StatCode = iEnumClass.spStatictics.CIBILRelation OrElse StatCode = iEnumClass.spStatictics.CIBILCurrency OrElse
                    StatCode = iEnumClass.spStatictics.FundSupporter OrElse StatCode = iEnumClass.spStatictics.UtilityServiceTypes Then
                    sQry = sQry & dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  Code NOT IN(SELECT Code FROM " & TableName(StatCode) & " ) " & criteria
                ElseIf StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    sQry = sQry & dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE  EmployeeCode NOT IN(SELECT EmployeeCode FROM " & TableName(StatCode) & " ) "
                Else
                    ' Fallback half: en-US rows whose code has no row in the current UI language.
                    ' With UI culture ar-SA, codes 1 and 2 translated and code 3 only in en-US,
                    ' the combo shows 1 and 2 in ar-SA plus 3 in en-US. When the UI culture is
                    ' en-US itself this half is empty.
                    sQry = sQry & dbHelper.GetSelectQuery(TableName(StatCode)) & " WHERE UPPER(LangID)='EN-US' AND Code NOT IN(SELECT Code FROM " & TableName(StatCode) & " WHERE UPPER(LangID)='" & langid.ToUpper & "') " & criteria
                End If
                sQry = sQry & strOrderBy

                If StatCode = iEnumClass.spStatictics.AccountRecoverMaster Then
                    ' SQL Server accepts an ORDER BY after the last UNION member and sorts the
                    ' whole result. On Oracle the union is wrapped in a derived table named tab
                    ' and sorted outside it. For any other DBType no ORDER BY is added.
                    If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        sQry = sQry & " ORDER BY EmployeeCode "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        sQry = " SElect tab.* from (" & sQry & ") tab ORDER BY tab.EmployeeCode "
                    End If
                Else
                    If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                        sQry = sQry & " ORDER BY Code "
                    ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        sQry = " SElect tab.* from (" & sQry & ") tab ORDER BY tab.Code "
                    End If
                End If

                GetList = OpenDataTable(sQry, "", True)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Default property, so an instance can be indexed with an spStatictics value to get its
    ''' physical table name. Every query builder in this class goes through it. A value with no Case
    ''' below yields an empty string, which the callers insert into their SQL as it is.
    ''' </summary>
    Default Public ReadOnly Property TableName(ByVal StatCode As iEnumClass.spStatictics) As String
        Get
            Select Case StatCode
                Case iEnumClass.spStatictics.Branch
                    Return "BranchMaster"
                Case iEnumClass.spStatictics.AccountType
                    Return "AccountType"
                Case iEnumClass.spStatictics.AccountStatus
                    Return "AccountStatus"
                Case iEnumClass.spStatictics.Authority
                    Return "Authority"
                Case iEnumClass.spStatictics.Category
                    Return "Category"
                Case iEnumClass.spStatictics.Classification
                    Return "Classification"
                Case iEnumClass.spStatictics.Constitution
                    Return "Constitution"
                Case iEnumClass.spStatictics.Country
                    Return "Country"
                Case iEnumClass.spStatictics.AgentCode
                    Return "AgentCode"
                Case iEnumClass.spStatictics.FreezingIndicator
                    Return "FreezingInd"
                Case iEnumClass.spStatictics.GovernmentGuarantee
                    Return "GovtGuarantee"
                Case iEnumClass.spStatictics.Health
                    Return "Health"
                Case iEnumClass.spStatictics.IncomeTax
                    Return "IncomeTax"
                Case iEnumClass.spStatictics.Industry
                    Return "Industry"
                Case iEnumClass.spStatictics.Location
                    Return "Location"
                Case iEnumClass.spStatictics.MRTP
                    Return "MRTP"
                Case iEnumClass.spStatictics.Occupation
                    Return "Occupation"
                Case iEnumClass.spStatictics.PassingIndicator
                    Return "PassingIndicator"
                Case iEnumClass.spStatictics.Sector
                    Return "Sector"
                Case iEnumClass.spStatictics.Purpose
                    Return "Purpose"
                Case iEnumClass.spStatictics.Refinance
                    Return "ReFinance"
                Case iEnumClass.spStatictics.SCC
                    Return "SCC"
                Case iEnumClass.spStatictics.SccClassification
                    Return "SccClassification"
                Case iEnumClass.spStatictics.Segment
                    Return "Segment"
                Case iEnumClass.spStatictics.SSI
                    Return "SSI"
                Case iEnumClass.spStatictics.TwentyPoint
                    Return "TwentyPoint"
                Case iEnumClass.spStatictics.OperationType
                    Return "OperationMode"
                Case iEnumClass.spStatictics.DisHonour
                    Return "Dishonour"
                Case iEnumClass.spStatictics.FDRatePattern
                    Return "FDRatePattern"
                Case iEnumClass.spStatictics.DepositSource
                    Return "DepositSource"
                Case iEnumClass.spStatictics.NPACode
                    Return "NPA"
                Case iEnumClass.spStatictics.RemarkTypes
                    Return "RemarkTypes"
                Case iEnumClass.spStatictics.LimitNature
                    Return "LimitNature"
                Case iEnumClass.spStatictics.SecurityNature
                    Return "SecurityNature"
                Case iEnumClass.spStatictics.CrIntIndicator
                    Return "CreditInterestIndicator"
                Case iEnumClass.spStatictics.DrIntIndicator
                    Return "DebitInterestIndicator"
                Case iEnumClass.spStatictics.PenalIntIndicator
                    Return "PenalInterestIndicator"
                Case iEnumClass.spStatictics.NRICode
                    Return "NRICode"
                Case iEnumClass.spStatictics.Relation
                    Return "Relation"
                Case iEnumClass.spStatictics.RiskFactor
                    Return "RiskFactor"
                Case iEnumClass.spStatictics.InsuranceCompanyMst
                    Return "InsuranceCompanyMaster"
                Case iEnumClass.spStatictics.DocumentTypeMst
                    Return "DocumentTypeMaster"
                Case iEnumClass.spStatictics.ActivityCode
                    Return "ActivityCode"
                Case iEnumClass.spStatictics.GradeMst
                    Return "GradeMaster"
                Case iEnumClass.spStatictics.AdequacyCapitalMst
                    Return "AdequacyCapitalMaster"
                Case iEnumClass.spStatictics.InspectionStatus
                    Return "InspectionStatus"
                Case iEnumClass.spStatictics.UtilityServiceTypes
                    Return "UtilServiceType"
                Case iEnumClass.spStatictics.CounterGuarantee
                    Return "CounterGuarantee"
                Case iEnumClass.spStatictics.RejectionPMaster
                    Return "RejectCode"
                Case iEnumClass.spStatictics.Area
                    Return "Area"
                Case iEnumClass.spStatictics.Scheme
                    Return "Scheme"
                Case iEnumClass.spStatictics.FDRatePattern
                    Return "FDRatePattern"
                Case iEnumClass.spStatictics.CardTypeMaster
                    Return "CardType"
                Case iEnumClass.spStatictics.StockExchange
                    Return "StockExchange"
                Case iEnumClass.spStatictics.Religion
                    Return "Religion"
                Case iEnumClass.spStatictics.Caste
                    Return "Caste"
                Case iEnumClass.spStatictics.Education
                    Return "education"
                Case iEnumClass.spStatictics.House
                    Return "house"
                Case iEnumClass.spStatictics.SalariedGrade
                    Return "salariedgrade"
                Case iEnumClass.spStatictics.Vehicle
                    Return "vehicle"
                Case iEnumClass.spStatictics.SuspiciousTypes
                    Return "SuspiciousTypes"
                Case iEnumClass.spStatictics.Classification
                    Return "LevelDesc"
                Case iEnumClass.spStatictics.ExternalLocation
                    Return "ExternalLocation"
                Case iEnumClass.spStatictics.LoanNature
                    Return "LoanNature"
                Case iEnumClass.spStatictics.LoanSector
                    Return "LoanSector"
                Case iEnumClass.spStatictics.LoanTerm
                    Return "LoanTerm"
                Case iEnumClass.spStatictics.LoanScheme
                    Return "LoanScheme"
                Case iEnumClass.spStatictics.LoanCategory
                    Return "LoanCategory"
                Case iEnumClass.spStatictics.LoanClassification
                    Return "LoanClassification"
                Case iEnumClass.spStatictics.CustStatus
                    Return "CustStatus"
                Case iEnumClass.spStatictics.LegalStatus
                    Return "legalStatus"
                Case iEnumClass.spStatictics.Division
                    Return "Division"
                Case iEnumClass.spStatictics.Period
                    Return "Period"
                Case iEnumClass.spStatictics.SubSector
                    Return "SubSector"
                Case iEnumClass.spStatictics.SubPurpose
                    Return "SubPurpose"
                Case iEnumClass.spStatictics.TrnPurpose
                    Return "TrnPurpose"
                Case iEnumClass.spStatictics.InvestorType
                    Return "InvestorType"
                Case iEnumClass.spStatictics.ScriptTransaction
                    Return "ScriptTransaction"
                Case iEnumClass.spStatictics.ShareSecurityNature
                    Return "ShareSecurityNature"
                Case iEnumClass.spStatictics.ClientType
                    Return "ClientType"
                Case iEnumClass.spStatictics.ClientSubType
                    Return "ClientSubType"
                Case iEnumClass.spStatictics.CategoryType
                    Return "CategoryType"
                Case iEnumClass.spStatictics.CourierType
                    Return "CourierType"
                Case iEnumClass.spStatictics.GoldItemType
                    Return "GoldItemType"
                Case iEnumClass.spStatictics.BullionType
                    Return "BullionTypeMst"
                Case iEnumClass.spStatictics.Supplier
                    Return "Supplier"
                Case iEnumClass.spStatictics.RegistrationType
                    Return "RegistrationType"
                Case iEnumClass.spStatictics.ReturnReason
                    Return "returnreason"
                Case iEnumClass.spStatictics.StateMaster
                    Return "InsuranceType"
                Case iEnumClass.spStatictics.DirectorMaster
                    Return "DirectorMaster"
                Case iEnumClass.spStatictics.DirectChargesMaster
                    Return "DirectChargesMst"
                Case iEnumClass.spStatictics.AccountRecoverMaster
                    Return "AccountRecoveryMst"
                Case iEnumClass.spStatictics.RejectReasonMaster
                    Return "RejectReasonMaster"
                Case iEnumClass.spStatictics.SourceOfFund
                    Return "sourceoffund"
                Case iEnumClass.spStatictics.AcPurpose
                    Return "AcPurpose"
                Case iEnumClass.spStatictics.TransferReason
                    Return "EmployedIn"
                Case iEnumClass.spStatictics.ReferedBy
                    Return "Referedby"
                Case iEnumClass.spStatictics.IBBillPayCompany
                    Return "IBBillPayCompanyMaster"
                Case iEnumClass.spStatictics.IBFeesPayInstitution
                    Return "IBFeesPayInstituteMaster"
                Case iEnumClass.spStatictics.IBPilgrim
                    Return "IBPilgrimMaster"
                Case iEnumClass.spStatictics.IBInsuranceCompany
                    Return "IBInsuranceCompanyMaster"
                Case iEnumClass.spStatictics.AccountClosingReason
                    Return "Acclosereason"
                Case iEnumClass.spStatictics.LoanGuarantee
                    Return "LoanGuaranteeMast"
                Case iEnumClass.spStatictics.ProfitSharing
                    Return "ProfitSharingMst"
                Case iEnumClass.spStatictics.KPIFactor
                    Return "KPIFactorMst"
                Case iEnumClass.spStatictics.LifeStyle
                    Return "LifeStyle"
                Case iEnumClass.spStatictics.RatioAnalysis
                    Return "RatioAnalysis"
                Case iEnumClass.spStatictics.PatternMaster
                    Return "PatternMaster"
                Case iEnumClass.spStatictics.QuestionMastGroup
                    Return "QuestionMastGroup"
                Case iEnumClass.spStatictics.IBCConditions
                    Return "IBCConditions"
                Case iEnumClass.spStatictics.DirRelation
                    Return "DirRelation"
                Case iEnumClass.spStatictics.MFMaster
                    Return "MFMaster"
                Case iEnumClass.spStatictics.DPServiceProvider
                    Return "DPServiceProvider"
                Case iEnumClass.spStatictics.Designation
                    Return "Designation"
                Case iEnumClass.spStatictics.RoleOfCustomer
                    Return "RoleOfCustomerMst"
                Case iEnumClass.spStatictics.Classification
                    Return "ClassificationMst"
                Case iEnumClass.spStatictics.Gender
                    Return "GenderMst"
                Case iEnumClass.spStatictics.MaritalStatus
                    Return "MaritalStatusMst"
                Case iEnumClass.spStatictics.FateStatus
                    Return "FateStatusMst"
                Case iEnumClass.spStatictics.SocialStatus
                    Return "SocialStatusMst"
                Case iEnumClass.spStatictics.Residency
                    Return "ResidencyMst"
                Case iEnumClass.spStatictics.Employment
                    Return "EmploymentMst"
                Case iEnumClass.spStatictics.EducationLevel
                    Return "EducationLevelMst"
                Case iEnumClass.spStatictics.PostalCodes
                    Return "PostalCodesMst"
                Case iEnumClass.spStatictics.LegalForm
                    Return "LegalFormMst"
                Case iEnumClass.spStatictics.BusinessStatus
                    Return "BusinessStatusMst"
                Case iEnumClass.spStatictics.IndustrySector
                    Return "IndustrySectorMst"
                Case iEnumClass.spStatictics.NegativeStatus
                    Return "NegativeStatusMst"
                Case iEnumClass.spStatictics.NoOfEmployees
                    Return "NoOfEmployeesMst"
                Case iEnumClass.spStatictics.TransferStatus
                    Return "TransferStatusMst"
                Case iEnumClass.spStatictics.TypeOfContract
                    Return "TypeOfContractMst"
                Case iEnumClass.spStatictics.PurposeOfFinancing
                    Return "PurposeOfFinancingMst"
                Case iEnumClass.spStatictics.TypeOfPaymentPeriod
                    Return "TypeOfPaymentPeriodMst"
                Case iEnumClass.spStatictics.CollateralType
                    Return "CollateralTypeMst"
                Case iEnumClass.spStatictics.NegativeStatusOfContract
                    Return "NegativeStatusOfContractMst"
                Case iEnumClass.spStatictics.PhaseOfContract
                    Return "PhaseOfContractMst"
                Case iEnumClass.spStatictics.ContractStatus
                    Return "ContractStatusMst"
                Case iEnumClass.spStatictics.CIBILRelation
                    Return "CIBILRelationMst"
                Case iEnumClass.spStatictics.CIBILCurrency
                    Return "CIBILCurrencyMst"
                Case iEnumClass.spStatictics.FundSupporter
                    Return "FundSupporter"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Lists castes with their religion's code and text. Caste rows come from the subquery built by
    ''' GetSubQueryForLangDesc, whose text column is aliased CDescr and renamed Descr here. Religion
    ''' rows come from the subquery GetSubQueryForLang builds for the current UI culture, and the
    ''' two are joined on Caste.ReligionCode.
    ''' </summary>
    Public Function GetCasteReligionList(ByVal pReligionCode As Short) As DataTable
        Dim langid As String = ""
        Dim rTable As DataTable
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            Dim strsql As String = "Select Caste.Code,Caste.CDescr as Descr,Religion.Code as RCode,Religion.Descr as RDescr From ( " & GetSubQueryForLangDesc("Caste", "Descr", "CDescr", "Code") & " ) Caste, " & GetSubQueryForLang("Religion", langid) & " Where Caste.ReligionCode=Religion.Code"
            ' A positive pReligionCode narrows the list to that religion; 0 or a negative value
            ' lists the castes of all religions.
            If pReligionCode > 0 Then
                strsql = strsql & " And Religion.Code=" & CInt(pReligionCode)
            End If
            ' Castes are ordered by their own code, so castes of different religions are
            ' interleaved when no religion is given.
            strsql = strsql & " Order By Caste.Code"
            Return OpenDataTable(strsql, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetCasteReligionList", gModuleName, True)
        Finally
            rTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the next free code as the table's highest code plus one. NVL or ISNULL turns the MAX
    ''' of no rows into 0, so an empty table yields 1. With pSkipLangId True the maximum spans the
    ''' rows of all languages; otherwise only rows of the current UI culture count.
    ''' </summary>
    Public Function GetAutoNo(ByVal StatCode As iEnumClass.spStatictics, Optional ByVal pSkipLangId As Boolean = False) As Integer
        Dim rTable As New DataTable, strSql As String = "", tblName As String = Me.TableName(StatCode)
        Dim langid As String = "", VDate As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            If pSkipLangId = True Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' DirectChargesMaster numbers its ChargesNo column instead of Code.
                    If StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                        strSql = " select nvl(max(ChargesNo),0)+1 as code from " & tblName
                    ElseIf StatCode = iEnumClass.spStatictics.Classification Then
                        ' Classification considers only codes below 100. With codes 5, 12 and 150
                        ' present, the next number is 13.
                        strSql = " select nvl(max(code),0)+1 as code from " & tblName & " where Code < 100 "
                    Else
                        strSql = " select nvl(max(code),0)+1 as code from " & tblName
                    End If
                Else
                    If StatCode = iEnumClass.spStatictics.DirectChargesMaster Then
                        strSql = " select isnull(max(ChargesNo),0)+1 as code from " & tblName
                    ElseIf StatCode = iEnumClass.spStatictics.Classification Then
                        strSql = " select isnull(max(code),0)+1 as code from " & tblName & " where Code < 100 "
                    Else
                        strSql = " select isnull(max(code),0)+1 as code from " & tblName
                    End If
                End If
            Else
                If StatCode = iEnumClass.spStatictics.Classification Then
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        strSql = " select nvl(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "' and code < 100 "
                    Else
                        strSql = " select isnull(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "' and code < 100 "
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Without pSkipLangId, two languages can hold different maxima. If en-US
                    ' reaches 20 and ar-SA only 8, an ar-SA user gets 9.
                    strSql = " select nvl(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "'"
                Else
                    strSql = " select isnull(max(code),0)+1 as code from " & tblName & " where UPPER(langid) = '" & langid.ToUpper & "'"
                End If
            End If
            rTable = OpenDataTable(strSql, tblName, True)
            ' The query is an aggregate without GROUP BY, so it always returns exactly one row.
            ' Val reads the value as a number before CInt narrows it to Integer.
            GetAutoNo = CInt(Val(rTable.Rows(0).Item("code")))
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAutoNo", gModuleName, True)
        Finally
            rTable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists FD rate patterns from the en-US rows that apply to the application type pApplication
    ''' or to all types, which Applicable = 0 marks. The staff and senior-citizen flags then choose
    ''' a customer category.
    ''' </summary>
    Public Function GetFdRatePattern(ByVal pApplication As Integer, Optional ByVal pIsStaff As Boolean = False, Optional ByVal pIsSrCtzn As Boolean = False) As DataTable
        Dim sQry As String = "", rsTable As New DataTable, langid As String = ""
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            sQry = " SELECT a.Code,a.Descr,a.Applicable FROM FDRatePattern a LEFT OUTER JOIN FDRatePattern b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "'  WHERE UPPER(a.LangID)='EN-US' and a.Applicable  in (0," & pApplication & ")"
            ' Staff only keeps rows with Staff = 1 and the senior-citizen flag 0 or NULL; senior
            ' only is the reverse; both keeps rows with either flag set; neither adds no category
            ' filter.
            If pIsStaff = True And pIsSrCtzn = False Then
                sQry = sQry & " and a.Staff = 1 and " & GetIsNullForSQL() & "(a.seniorcitizen,0) = 0 "
            ElseIf pIsSrCtzn = True And pIsStaff = False Then
                sQry = sQry & " and a.seniorcitizen = 1 and " & GetIsNullForSQL() & "(a.Staff,0)=0 "
            ElseIf pIsStaff = True And pIsSrCtzn = True Then
                sQry = sQry & " and ( a.Staff = 1 or a.seniorcitizen = 1 )"
            End If
            rsTable = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetFdRatePattern", gModuleName, True)
        End Try
        Return (rsTable)
    End Function

    ''' <summary>
    ''' Same selection as GetFdRatePattern plus a payout-frequency filter, run through a scratch
    ''' table. The en-US rows are copied into it, their descr and langid are overwritten from the
    ''' rows of the current UI language, and then code, descr and Applicable are read ordered by
    ''' code before the table is dropped.
    ''' </summary>
    Public Function GetFdRatePatternFreqWise(ByVal pApplication As Integer, Optional ByVal Freq As Short = 0, Optional ByVal pIsStaff As Boolean = False, Optional ByVal pIsSrCtzn As Boolean = False, Optional ByVal pIntInd As Short = 0) As DataTable
        Dim sQry As String, rsTable As DataTable
        Try
            Dim langid As String = "", tblName As String = String.Empty

            Try
                langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName

                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' On SQL Server a #-prefixed temporary table belongs to the connection's
                    ' session, so concurrent callers do not share it.
                    tblName = "#tmpStats"
                Else
                    ' Oracle gets a regular table named tmpStats_ followed by a random number
                    ' between 0 and 10,000,000; DropTableExist removes it after the read.
                    Randomize()
                    tblName = "tmpStats_" + CInt(Rnd() * 10000000).ToString
                End If

                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' SELECT INTO creates the temporary table with the same columns as
                    ' FDRatePattern, which the UPDATE and the final SELECT rely on.
                    sQry = "select * into " & tblName & " from  " & TableName(iEnumClass.spStatictics.FDRatePattern) & "  where UPPER(langid) = 'EN-US' and Applicable  in (0," & pApplication & ")"

                    ' Freq 1 to 5 keep only patterns that offer monthly, quarterly, half-yearly,
                    ' yearly or on-maturity payout. 0 or any other value adds no frequency filter.
                    If Freq = 1 Then
                        sQry = sQry & " and Monthly=1"
                    ElseIf Freq = 2 Then
                        sQry = sQry & " and Quarterly=1"
                    ElseIf Freq = 3 Then
                        sQry = sQry & " and HalfYearly=1"
                    ElseIf Freq = 4 Then
                        sQry = sQry & " and Yearly=1"
                    ElseIf Freq = 5 Then
                        sQry = sQry & " and Onmaturity=1"
                    End If
                    If pIntInd <> 0 Then
                        ' A non-zero pIntInd keeps rows whose Intind equals it or is 0 or NULL;
                        ' pIntInd 2, for example, keeps Intind 2, 0 and NULL.
                        sQry = sQry & " and isnull(Intind,0) in (" & CInt(pIntInd) & ",0) "
                    End If

                    If pIsStaff = True And pIsSrCtzn = False Then
                        sQry = sQry & " and Staff = 1 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    ElseIf pIsSrCtzn = True And pIsStaff = False Then
                        sQry = sQry & " and seniorcitizen = 1 and " & GetIsNullForSQL() & "(Staff,0)=0 "
                    ElseIf pIsStaff = True And pIsSrCtzn = True Then
                        sQry = sQry & " and ( Staff = 1 or seniorcitizen = 1 )"
                        'if both staff and seniorcitizen is undone then show both general and staff rate
                    ElseIf pIsStaff = False And pIsSrCtzn = False And getBankNature() = 11 Then
                        ' Only when getBankNature returns 11 does the general-customer case
                        ' exclude rows flagged for staff or senior citizens. For other results no
                        ' category filter is added.
                        sQry = sQry & " and " & GetIsNullForSQL() & "(staff,0) = 0 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    End If
                    ExecuteQuery(sQry, False, 180)

                    'if langid is not en-us then update decription & langid from langid file
                    If langid.Trim.ToUpper <> "EN-US" Then
                        ' Runs only for a UI culture other than en-US. It copies descr and langid
                        ' from the row of that language with the same code, using SQL Server's
                        ' UPDATE ... FROM join. Codes without a translation match no f2 row and
                        ' keep their en-US text.
                        sQry = "update " & tblName & " set descr = f2.descr, langid = f2.langid from " &
                              tblName & " f1, " & TableName(iEnumClass.spStatictics.FDRatePattern) & " f2" &
                              " where UPPER(f2.langid) = '" & langid.ToUpper & "' and f1.code = f2.code"
                        ExecuteQuery(sQry, False, 180)
                    End If
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' CREATE TABLE AS SELECT gives the Oracle scratch table the columns of
                    ' FDRatePattern, filled from the filtered en-US rows.
                    sQry = "CREATE TABLE " & tblName & " AS SELECT * From  " & TableName(iEnumClass.spStatictics.FDRatePattern) & "  where UPPER(langid) = 'EN-US' and Applicable  in (0," & pApplication & ")"

                    If Freq = 1 Then
                        sQry = sQry & " and Monthly=1"
                    ElseIf Freq = 2 Then
                        sQry = sQry & " and Quarterly=1"
                    ElseIf Freq = 3 Then
                        sQry = sQry & " and HalfYearly=1"
                    ElseIf Freq = 4 Then
                        sQry = sQry & " and Yearly=1"
                    ElseIf Freq = 5 Then
                        sQry = sQry & " and Onmaturity=1"
                    End If

                    If pIsStaff = True And pIsSrCtzn = False Then
                        sQry = sQry & " and Staff = 1 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    ElseIf pIsSrCtzn = True And pIsStaff = False Then
                        sQry = sQry & " and seniorcitizen = 1 and " & GetIsNullForSQL() & "(Staff,0)=0 "
                    ElseIf pIsStaff = True And pIsSrCtzn = True Then
                        sQry = sQry & " and ( Staff = 1 or seniorcitizen = 1 )"
                    ElseIf pIsStaff = False And pIsSrCtzn = False And getBankNature() = 11 Then
                        sQry = sQry & " and " & GetIsNullForSQL() & "(staff,0) = 0 and " & GetIsNullForSQL() & "(seniorcitizen,0) = 0 "
                    End If
                    ExecuteQuery(sQry, False, 180)

                    'if langid is not en-us then update decription & langid from langid file
                    If langid.Trim.ToUpper <> "EN-US" Then
                        ' Oracle's UPDATE takes the new values from a correlated subquery. The
                        ' outer IN condition limits the update to codes that have a translation;
                        ' without it the subquery would set descr and langid to NULL for the other
                        ' rows.
                        sQry = "update " & tblName & " f1 set (f1.descr,f1.langid) = (select f2.descr ,f2.langid from " & TableName(iEnumClass.spStatictics.FDRatePattern) & " f2" &
                                " where UPPER(f2.langid) = '" & langid.ToUpper & "' and f1.code = f2.code)" &
                                "  where f1.code in (select f2.code from " & TableName(iEnumClass.spStatictics.FDRatePattern) & " f2 where  UPPER(f2.langid) = '" & langid.ToUpper & "')"
                        ExecuteQuery(sQry, False, 180)
                    End If
                End If

            Catch ex As Exception

            End Try

            'select of the actual table content
            Dim stmpTable As String, sQuery As String, SortOrdBy As String
            ' Only code, descr and Applicable are returned, ordered by code.
            stmpTable = "m.code,m.descr,m.Applicable"
            SortOrdBy = "Order by m.Code"

            sQry = "Select " & stmpTable & " From " & tblName & " m"
            sQuery = sQry & " " & SortOrdBy
            rsTable = OpenDataTable(sQuery, "", True)
            ' The scratch table is dropped once its contents are in rsTable.
            DropTableExist(tblName, True)
            Return rsTable
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetFdRatePatternFreqWise", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fetches one entry by code. Language-free tables are matched on Code alone; the other tables
    ''' return only their en-US row.
    ''' </summary>
    Public Function GetNewName(ByVal StatCode As iEnumClass.spStatictics, ByVal code As Integer) As DataTable

        Try
            Dim sQuery As String
            If StatCode = iEnumClass.spStatictics.RejectReasonMaster Or StatCode = iEnumClass.spStatictics.Designation OrElse
                StatCode = iEnumClass.spStatictics.RoleOfCustomer OrElse
                StatCode = iEnumClass.spStatictics.Classification OrElse StatCode = iEnumClass.spStatictics.Gender OrElse
                StatCode = iEnumClass.spStatictics.MaritalStatus OrElse StatCode = iEnumClass.spStatictics.FateStatus OrElse
                StatCode = iEnumClass.spStatictics.SocialStatus OrElse StatCode = iEnumClass.spStatictics.Residency OrElse
                StatCode = iEnumClass.spStatictics.Employment OrElse StatCode = iEnumClass.spStatictics.EducationLevel OrElse
                StatCode = iEnumClass.spStatictics.PostalCodes OrElse StatCode = iEnumClass.spStatictics.LegalForm OrElse
                StatCode = iEnumClass.spStatictics.BusinessStatus OrElse StatCode = iEnumClass.spStatictics.IndustrySector OrElse
                StatCode = iEnumClass.spStatictics.NegativeStatus OrElse StatCode = iEnumClass.spStatictics.NoOfEmployees OrElse
                StatCode = iEnumClass.spStatictics.TransferStatus OrElse StatCode = iEnumClass.spStatictics.TypeOfContract OrElse
                StatCode = iEnumClass.spStatictics.PurposeOfFinancing OrElse StatCode = iEnumClass.spStatictics.TypeOfPaymentPeriod OrElse
                StatCode = iEnumClass.spStatictics.CollateralType OrElse StatCode = iEnumClass.spStatictics.NegativeStatusOfContract OrElse
                StatCode = iEnumClass.spStatictics.PhaseOfContract OrElse StatCode = iEnumClass.spStatictics.ContractStatus OrElse
                StatCode = iEnumClass.spStatictics.CIBILRelation OrElse StatCode = iEnumClass.spStatictics.CIBILCurrency OrElse
                StatCode = iEnumClass.spStatictics.FundSupporter Then
                sQuery = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE  Code = " & code
            Else
                sQuery = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE UPPER(LangID) = 'EN-US'  AND Code = " & code
            End If
            GetNewName = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNewName", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the base row for Code: the row of a language-free table, or the en-US row of a
    ''' multilingual one. InsertUpdateRecord calls it with code 0 to decide whether a first save
    ''' needs generated codes.
    ''' </summary>
    Public Function GetRecordLang(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short, ByRef plang As String) As DataTable


        Try

            Dim TblName As String, sQry As String

            Select Case StatCode

                Case iEnumClass.spStatictics.StateMaster, iEnumClass.spStatictics.RejectReasonMaster, iEnumClass.spStatictics.IBBillPayCompany,
                    iEnumClass.spStatictics.IBFeesPayInstitution, iEnumClass.spStatictics.IBPilgrim, iEnumClass.spStatictics.IBInsuranceCompany,
                    iEnumClass.spStatictics.LoanGuarantee, iEnumClass.spStatictics.PatternMaster,
                    iEnumClass.spStatictics.Designation, iEnumClass.spStatictics.RoleOfCustomer, iEnumClass.spStatictics.Classification,
                    iEnumClass.spStatictics.Gender, iEnumClass.spStatictics.MaritalStatus, iEnumClass.spStatictics.FateStatus,
                    iEnumClass.spStatictics.SocialStatus, iEnumClass.spStatictics.Residency, iEnumClass.spStatictics.Employment,
                    iEnumClass.spStatictics.EducationLevel, iEnumClass.spStatictics.PostalCodes, iEnumClass.spStatictics.LegalForm,
                    iEnumClass.spStatictics.BusinessStatus, iEnumClass.spStatictics.IndustrySector, iEnumClass.spStatictics.NegativeStatus,
                    iEnumClass.spStatictics.NoOfEmployees, iEnumClass.spStatictics.TransferStatus, iEnumClass.spStatictics.TypeOfContract,
                    iEnumClass.spStatictics.PurposeOfFinancing, iEnumClass.spStatictics.TypeOfPaymentPeriod, iEnumClass.spStatictics.CollateralType,
                    iEnumClass.spStatictics.NegativeStatusOfContract, iEnumClass.spStatictics.PhaseOfContract, iEnumClass.spStatictics.ContractStatus,
                    iEnumClass.spStatictics.CIBILRelation, iEnumClass.spStatictics.CIBILCurrency, iEnumClass.spStatictics.FundSupporter

                    ' This group is read by Code alone, whatever languages the table holds.
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " "

                Case Else

                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = 'EN-US'"

            End Select
            TblName = TableName(StatCode)
            GetRecordLang = OpenDataTable(sQry, TblName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordLang", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetRecordLang over its own list of language-free tables, but the DataTable it
    ''' returns is not named after the table.
    ''' </summary>
    Public Function GetRecordEnUS(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short) As DataTable
        Try

            Dim sQry As String

            Select Case StatCode

                Case iEnumClass.spStatictics.StateMaster, iEnumClass.spStatictics.RejectReasonMaster, iEnumClass.spStatictics.IBBillPayCompany,
                    iEnumClass.spStatictics.IBFeesPayInstitution, iEnumClass.spStatictics.IBPilgrim, iEnumClass.spStatictics.IBInsuranceCompany,
                    iEnumClass.spStatictics.LoanGuarantee, iEnumClass.spStatictics.PatternMaster, iEnumClass.spStatictics.IBCConditions,
                    iEnumClass.spStatictics.Designation, iEnumClass.spStatictics.RoleOfCustomer, iEnumClass.spStatictics.Classification,
                    iEnumClass.spStatictics.Gender, iEnumClass.spStatictics.MaritalStatus, iEnumClass.spStatictics.FateStatus,
                    iEnumClass.spStatictics.SocialStatus, iEnumClass.spStatictics.Residency, iEnumClass.spStatictics.Employment,
                    iEnumClass.spStatictics.EducationLevel, iEnumClass.spStatictics.PostalCodes, iEnumClass.spStatictics.LegalForm,
                    iEnumClass.spStatictics.BusinessStatus, iEnumClass.spStatictics.IndustrySector, iEnumClass.spStatictics.NegativeStatus,
                    iEnumClass.spStatictics.NoOfEmployees, iEnumClass.spStatictics.TransferStatus, iEnumClass.spStatictics.TypeOfContract,
                    iEnumClass.spStatictics.PurposeOfFinancing, iEnumClass.spStatictics.TypeOfPaymentPeriod, iEnumClass.spStatictics.CollateralType,
                    iEnumClass.spStatictics.NegativeStatusOfContract, iEnumClass.spStatictics.PhaseOfContract, iEnumClass.spStatictics.ContractStatus,
                    iEnumClass.spStatictics.CIBILRelation, iEnumClass.spStatictics.CIBILCurrency, iEnumClass.spStatictics.FundSupporter
                    ' Code is a Short widened with CInt before concatenation, so the SQL always
                    ' receives a plain integer literal.
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " "
                Case Else
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = 'EN-US'"

            End Select
            GetRecordEnUS = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordEnUS", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fetches by Code with the same en-US filter for multilingual tables as GetRecordEnUS. Only
    ''' the list of tables read without a language filter differs.
    ''' </summary>
    Public Function GetRecordNotEnUS(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short) As DataTable
        Try

            Dim sQry As String
            Select Case StatCode
                Case iEnumClass.spStatictics.StateMaster, iEnumClass.spStatictics.RejectReasonMaster, iEnumClass.spStatictics.IBBillPayCompany,
                    iEnumClass.spStatictics.IBFeesPayInstitution, iEnumClass.spStatictics.IBPilgrim, iEnumClass.spStatictics.IBInsuranceCompany,
                    iEnumClass.spStatictics.LoanGuarantee,
                    iEnumClass.spStatictics.Designation, iEnumClass.spStatictics.RoleOfCustomer, iEnumClass.spStatictics.Classification,
                    iEnumClass.spStatictics.Gender, iEnumClass.spStatictics.MaritalStatus, iEnumClass.spStatictics.FateStatus,
                    iEnumClass.spStatictics.SocialStatus, iEnumClass.spStatictics.Residency, iEnumClass.spStatictics.Employment,
                    iEnumClass.spStatictics.EducationLevel, iEnumClass.spStatictics.PostalCodes, iEnumClass.spStatictics.LegalForm,
                    iEnumClass.spStatictics.BusinessStatus, iEnumClass.spStatictics.IndustrySector, iEnumClass.spStatictics.NegativeStatus,
                    iEnumClass.spStatictics.NoOfEmployees, iEnumClass.spStatictics.TransferStatus, iEnumClass.spStatictics.TypeOfContract,
                    iEnumClass.spStatictics.PurposeOfFinancing, iEnumClass.spStatictics.TypeOfPaymentPeriod, iEnumClass.spStatictics.CollateralType,
                    iEnumClass.spStatictics.NegativeStatusOfContract, iEnumClass.spStatictics.PhaseOfContract, iEnumClass.spStatictics.ContractStatus,
                    iEnumClass.spStatictics.CIBILRelation, iEnumClass.spStatictics.CIBILCurrency, iEnumClass.spStatictics.FundSupporter
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " "
                Case Else
                    sQry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = 'EN-US'"
            End Select
            GetRecordNotEnUS = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordNotEnUS", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Looks for a row whose code, text and (except for StateMaster) language all match, so a
    ''' caller can tell whether that exact entry already exists. StateMaster matches its Name column
    ''' without a language; the other tables match Descr in the upper-cased pLangid. Single quotes
    ''' are doubled in both strings, so text such as "Children's" stays one literal.
    ''' </summary>
    Public Function GetRecordLangid(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short, ByRef PDescr As String, ByRef pLangid As String) As DataTable
        Dim sqry As String
        Try
            If StatCode = iEnumClass.spStatictics.StateMaster Then
                sqry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND " _
                + " Name = '" & Replace(PDescr, "'", "''") & "'"
            Else
                sqry = dbHelper.GetSelectQuery(TableName(StatCode)) + " WHERE Code = " & CInt(Code) & " AND UPPER(LangID) = '" _
                + pLangid.ToUpper.Replace("'", "''") & "' AND Descr = '" & Replace(PDescr, "'", "''") & "'"
            End If
            GetRecordLangid = OpenDataTable(sqry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordLangid", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the sub-purposes whose code lies within the StartCode to EndCode range of purpose
    ''' PurposeCode, with text in the UI language falling back to en-US. For a purpose with
    ''' StartCode 401 and EndCode 410, sub-purposes 401 to 410 are returned. A NULL bound counts as
    ''' 0. OrderBy 0 sorts by Code and any other value by Descr.
    ''' </summary>
    Public Function GetSubPurposeList(ByVal PurposeCode As Short, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            ' An empty culture name, as the invariant culture has, falls back to en-US so the
            ' translation join still gets a language.
            If String.IsNullOrEmpty(langid) Then
                langid = "en-US"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM SubPurpose a LEFT OUTER JOIN SubPurpose b ON a.Code=b.Code AND UPPER(b.LangID)='{0}' ", langid.ToUpper)
                ' The Purpose row is taken from its en-US version only, so its range is the same
                ' whatever the UI language.
                sQry = sQry & String.Format(" INNER JOIN Purpose c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= NVL(c.StartCode,0) AND a.Code <= NVL(c.EndCode,0) ", PurposeCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            Else
                sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM SubPurpose a LEFT OUTER JOIN SubPurpose b ON a.Code=b.Code AND b.LangID='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Purpose c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= ISNULL(c.StartCode,0) AND a.Code <= ISNULL(c.EndCode,0) ", PurposeCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            End If
            GetSubPurposeList = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubPurposeList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same range lookup as GetSubPurposeList, for the sub-sectors that fall inside the StartCode
    ''' to EndCode range of sector SectorCode.
    ''' </summary>
    Public Function GetSubSectorList(ByVal SectorCode As Short, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "EN-US"
            End If
            langid = langid.Trim.ToUpper
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM SubSector a LEFT OUTER JOIN SubSector b ON a.Code=b.Code AND UPPER(b.LangID)='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Sector c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= NVL(c.StartCode,0) AND a.Code <= NVL(c.EndCode,0) ", SectorCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            Else
                sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM SubSector a LEFT OUTER JOIN SubSector b ON a.Code=b.Code AND b.LangID='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" INNER JOIN Sector c ON c.Code={0} AND UPPER(c.LangID)='EN-US' AND a.Code >= ISNULL(c.StartCode,0) AND a.Code <= ISNULL(c.EndCode,0) ", SectorCode)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' ORDER BY {0}", IIf(OrderBy = 0, "Code", "Descr"))
            End If
            GetSubSectorList = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubSectorList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the client subtypes belonging to client type ClientID from the en-US rows, showing
    ''' translated text when present. OrderBy works as in GetSubPurposeList.
    ''' </summary>
    Public Function GetSubClientList(ByVal ClientID As Integer, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "EN-US"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM ClientSubType a LEFT OUTER JOIN ClientSubType b ON a.Code=b.Code AND UPPER(b.LangID)='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' AND a.ClientType={0} ORDER BY {1}", ClientID, IIf(OrderBy = 0, "Code", "Descr"))
            Else
                sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM ClientSubType a LEFT OUTER JOIN ClientSubType b ON a.Code=b.Code AND b.LangID='{0}' ", langid.ToUpper)
                sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='EN-US' AND a.ClientType={0} ORDER BY {1}", ClientID, IIf(OrderBy = 0, "Code", "Descr"))
            End If
            GetSubClientList = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSubClientList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' In this method the roles of a and b are the other way round from the other list methods. a
    ''' holds rows in the current UI language and b the en-US row, so only sectors that have a row
    ''' in that language are listed, and their en-US text is shown whenever it exists.
    ''' </summary>
    Public Function GetSectorByMrtp(ByVal Mrtp As Integer, ByVal OrderBy As Short) As DataTable
        Dim sQry As String = String.Empty
        Dim langid As String = String.Empty
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(langid) Then
                langid = "EN-US"
            End If
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Mrtp 0 lists all sectors. Any other value keeps only sectors whose MrtpCode
                ' equals it, with NULL counting as 0.
                If Mrtp = 0 Then
                    sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "'  ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                Else
                    sQry = String.Format(" SELECT a.Code AS Code,NVL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "' AND nvl(a.MrtpCode,0)={0} ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                End If
            Else
                If Mrtp = 0 Then
                    sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "' ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                Else
                    sQry = String.Format(" SELECT a.Code AS Code,ISNULL(b.Descr,a.Descr) AS Descr FROM Sector a LEFT OUTER JOIN Sector b ON a.Code=b.Code AND UPPER(b.LangID)='EN-US' ")
                    sQry = sQry & String.Format(" WHERE UPPER(a.LangID)='" & langid.ToUpper & "' AND Isnull(a.MrtpCode,0)={0} ORDER BY {1}", Mrtp, IIf(OrderBy = 0, "Code", "Descr"))
                End If
            End If
            GetSectorByMrtp = OpenDataTable(sQry, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSectorByMrtp", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists referral sources from the en-US rows with translated text where it exists. A positive
    ''' code narrows the list to one entry; 0 lists all.
    ''' </summary>
    Public Function GetReferedByList(ByVal code As Short) As DataTable
        Dim strSelect As String = "", strSqlStr As String = ""
        Dim langid As String = ""
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = "a.code,NVL(b.descr,a.descr) AS descr "
            Else
                strSelect = "a.code,ISNULL(b.descr,a.descr) AS descr "
            End If
            strSqlStr = "SELECT " & strSelect & " FROM Referedby a LEFT OUTER JOIN Referedby b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "' "
            strSqlStr = strSqlStr & " WHERE UPPER(a.LangID)='EN-US' "
            If code > 0 Then
                strSqlStr = strSqlStr & " and a.Code=" & CInt(code)
            End If
            strSqlStr = strSqlStr & " ORDER BY a.Code "
            GetReferedByList = OpenDataTable(strSqlStr, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetReferedByList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists income-tax codes for a member type. memberType 0 keeps rows whose Member is 0 or NULL.
    ''' Any other value keeps that member type plus the rows marked 3, so memberType 1 gives Member
    ''' IN (1,3).
    ''' </summary>
    Public Function GetInComeTax(ByVal memberType As Short, Optional ByVal pFormType As String = "") As DataTable
        Dim strSelect As String = "", strSqlStr As String = ""
        Dim langid As String = ""
        Try
            langid = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSelect = "a.code,NVL(b.descr,a.descr) AS descr "
            Else
                strSelect = "a.code,ISNULL(b.descr,a.descr) AS descr "
            End If
            strSqlStr = "SELECT " & strSelect & " FROM incometax a LEFT OUTER JOIN incometax b ON a.Code=b.Code AND UPPER(b.LangID)='" & langid.ToUpper & "' "
            strSqlStr = strSqlStr & " WHERE UPPER(a.LangID)='EN-US' and " & GetIsNullForSQL() & "(a.Member,0) in ("
            If memberType = 0 Then
                strSqlStr = strSqlStr & " 0) "
            Else
                strSqlStr = strSqlStr & CInt(memberType) & ",3) "
            End If
            ' pFormType is raw SQL appended before ORDER BY, so it must begin with AND; blank
            ' input adds nothing.
            If pFormType.Trim <> "" Then
                strSqlStr = strSqlStr & pFormType.Trim
            End If
            strSqlStr = strSqlStr & " ORDER BY a.Code "
            GetInComeTax = OpenDataTable(strSqlStr, "", True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetInComeTax", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the smallest securitynature code among rows whose basecode is 6, or 0 when
    ''' ExecuteScalar returns Nothing.
    ''' </summary>
    Public Function GetSecurityNature(ByVal pBaseCode As Short) As Short
        Dim lstrSQlStr As String, lobjAccess_data As Object
        Try
            lstrSQlStr = "select min(code) as Code from securitynature where basecode = 6"
            lobjAccess_data = ExecuteScalar(lstrSQlStr, True)
            If IsNothing(lobjAccess_data) Then
                GetSecurityNature = 0
            Else
                ' CShort narrows the scalar, so the code must fit in a Short.
                GetSecurityNature = CShort(lobjAccess_data)
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSecurityNature", gModuleName, True)
        Finally
            lobjAccess_data = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads RiskType and RiskScore for one code of the table chosen by EnumTableNumber, with NULL
    ''' read as 0. RiskScore is returned and RiskType goes to intRiskType. With no matching row
    ''' nothing is assigned: the function returns 0 and intRiskType keeps the caller's value.
    ''' </summary>
    Public Function getRiskLevelandPoints(ByVal intcode As Integer, ByVal EnumTableNumber As iEnumClass.spStatictics, ByRef intRiskType As Integer) As Integer

        Dim strQuery As String, dt As New DataTable

        Try

            strQuery = "select " & GetIsNullForSQL() & "(RiskType,0) as  RiskType," & GetIsNullForSQL() & "(RiskScore,0) as RiskScore " &
            "from  " & TableName(EnumTableNumber) & " where code = " & intcode

            dt = OpenDataTable(strQuery, "", True)

            If dt.Rows.Count > 0 Then
                ' Only the first row is read, so if several language rows share the code, the
                ' database's row order decides which one counts.
                intRiskType = CInt(dt.Rows(0).Item("RiskType"))
                Return CInt(dt.Rows(0).Item("RiskScore"))
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "getRiskLevelandPoints", gModuleName, True)
        End Try

    End Function
End Class
