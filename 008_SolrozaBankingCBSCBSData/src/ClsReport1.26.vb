' Produces the remittance register report by turning filter arguments into one SQL text, running
' it through OpenDataTable, and binding the rows to a Crystal report template whose header texts
' are then filled in. The filters cover the instrument kind, the ledger type, the date range, the
' branch, and optional instrument-number and amount ranges. The SQL is assembled from shared
' fragments: a branch and instrument-kind filter, optional range filters, then one ledger block
' chosen by mLedgerType. Each ledger block picks its columns and tables by whether the remitting
' side is an own branch or a constituent bank. It may read the daily table, a historical table
' chosen from the dates, or both joined by union all. The order of steps matters because every
' ledger block appends the fragments built before it, and the report title reuses the text
' collected along the way.
Imports Solroza.Banking.CBS.CBSData.basDataClass
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class ClsReport1
    Inherits clsCommon

    ''' <summary>
    ''' Builds the remittance register query for one instrument kind and one ledger type, runs it,
    ''' and binds the rows to report template 110. It returns Nothing when DDChk = 1 and the
    ''' instrument has no remittance rows, when the query returns no rows, or when the template
    ''' cannot be loaded. blndata is only ever set to True, on success, so a caller should reset it
    ''' before the call. Errors are rethrown through LANVOVEXError.
    ''' </summary>
    Function getRemmitanceQuery(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mOptType As Short, ByVal mRemitAcNo As Double, ByVal mStDate As Date, ByVal mEnDate As Date, ByVal mStBrCode As Long, ByVal mEnBrCode As Long, ByVal mStChNo As Double, ByVal mEnChNo As Double, ByVal mStDraftAmt As Decimal, ByVal mEnDraftAmt As Decimal, ByVal mLedgerType As Short, ByVal mWorkingDate As Date, ByVal userid As String, ByVal terminalid As Integer, Optional ByVal pOwnConstBank As Integer = 0, Optional ByVal DDChk As Short = 0, Optional ByVal mIssuFrBrcode As Integer = 0, Optional ByVal mIssueToBrcode As Integer = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' sqlstr collects the final SQL text and sqlstr2 holds the select list of the current
        ' ledger block. sqlstr1 carries the branch and instrument-kind conditions, sqlstr3 the
        ' optional instrument-number and amount ranges, and tablename the historical table read by
        ' the second SELECT of each block.
        Dim sqlstr As String = "", sqlstr1 As String = "", tablename As String = ""
        Dim sqlstr2 As String = "", sqlstr3 As String = ""
        ' strType becomes the start of the report title: the instrument-kind word set in the first
        ' Select Case plus a ledger phrase added by the ledger block, for example "Draft " then "
        ' Issue Register " gives "Draft  Issue Register ".
        Dim strType As String = ""
        Dim ObjcallReports As clsCallReport
        Dim DtReport As DataTable, DtDDdet As DataTable
        Dim ObjRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim sqlstr8 As String = String.Empty
        ' ObjcallReports is only used after the query succeeds, to load template 110; its m_Report
        ' is what the function returns.
        ObjcallReports = New clsCallReport
        DtReport = New DataTable
        DtDDdet = New DataTable
        Try

            ' Single-instrument mode replaces the caller's date range with the span of dates on
            ' which instrument mStChNo appears in TrnRemitDetails for mbranchcode, so the register
            ' covers every movement of that one instrument.
            If DDChk = 1 Then
                sqlstr8 = "Select Trndate  from TrnRemitDetails where Instrumentnumber = " & mStChNo & " and BranchCode= " & mbranchcode & " order by Trndate desc"
                DtDDdet = OpenDataTable(sqlstr8, "", True)
                ' With no TrnRemitDetails rows for the instrument there is nothing to date the
                ' range from, so the call ends before any report query is built and blndata keeps
                ' its value.
                If DtDDdet.Rows.Count = 0 Then Return Nothing
                ' Rows come newest first, so the last row holds the earliest date and becomes the
                ' start. For example, with three rows the third row's date is the start and the
                ' first row's date is the end; with one row both dates are the same.
                mStDate = IIf(IsDBNull(DtDDdet.Rows(DtDDdet.Rows.Count - 1).Item(0)) = True, "", DtDDdet.Rows(DtDDdet.Rows.Count - 1).Item(0))
                mEnDate = IIf(IsDBNull(DtDDdet.Rows(0).Item(0)) = True, "", DtDDdet.Rows(0).Item(0))
            End If

            ' Both dates are compared to the working date as text in the SQLDATEFORMAT(False)
            ' form. When the whole range is the working date, only the daily table is needed as
            ' the historical table name.
            If mStDate.ToString(SQLDATEFORMAT(False)) = mWorkingDate.ToString(SQLDATEFORMAT(False)) And mEnDate.ToString(SQLDATEFORMAT(False)) = mWorkingDate.ToString(SQLDATEFORMAT(False)) Then
                tablename = " Dailytransactions "
            ElseIf GetTrnMonthTableName(mStDate, True) = GetTrnMonthTableName(mEnDate, True) Then
                tablename = GetTrnMonthTableName(mStDate, True)
            Else
                ' A range whose dates map to different period tables falls back to
                ' monthlytransactions.
                tablename = " monthlytransactions "
            End If
            ' A branch other than HOBRANCHCODE sees only its own rows, for example " and
            ' a.branchcode = 7 ". The head office sees the issuing-branch range mIssuFrBrcode to
            ' mIssueToBrcode instead. Both optional arguments default to 0, so a head-office call
            ' that leaves them out matches only branch 0.
            If mbranchcode <> HOBRANCHCODE Then
                sqlstr1 = " and a.branchcode = " & mbranchcode & " "
            Else
                sqlstr1 = " and a.branchcode between " & mIssuFrBrcode & " and " & mIssueToBrcode & " "
            End If

            ' Each instrument kind pairs a subtrcode with its voucher type: 1 gives DD with
            ' voucher type 2, 2 gives MT with 4, and 3 gives TT with 20. Any other value adds no
            ' kind filter and leaves strType empty, and the title texts further down are then not
            ' set.
            Select Case mOptType
                Case 1
                    sqlstr1 &= " and f.subtrcode ='DD' and a.vouchertype =" & 2
                    ' For drafts in the issue register (ledger type 1), only rows whose
                    ' printstatus is 1 are kept. Mail and telegraphic transfers get no
                    ' print-status filter.
                    If mLedgerType = 1 Then
                        sqlstr1 &= " and f.printstatus =1 "
                    End If
                    strType = "Draft "
                Case 2
                    sqlstr1 &= " and f.subtrcode ='MT' and a.vouchertype =" & 4
                    strType = "Mail Transfer "
                Case 3
                    sqlstr1 &= " and f.subtrcode ='TT' and a.vouchertype =" & 20
                    strType = "Telegrafic Transfer "
            End Select

            ' The instrument-number range is applied only when the end number is non-zero; a start
            ' number given with an end of 0 adds no filter here. For example, 1000 and 1050 give "
            ' and f.instrumentnumber between 1000 and 1050 ".
            If mEnChNo <> 0 Then
                sqlstr3 &= " and f.instrumentnumber between " & mStChNo & " and " & mEnChNo
            End If
            ' The amount range is applied only when the end amount is non-zero. This fragment also
            ' appends sqlstr1, and each block appends sqlstr1 again after sqlstr3, so the branch
            ' and kind conditions appear twice in the WHERE clause. Repeating an AND condition
            ' does not change which rows match.
            If Val(CStr(mEnDraftAmt)) <> 0 Then
                sqlstr3 &= " and a.amount between " & mStDraftAmt & " and " & mEnDraftAmt & sqlstr1
            End If

            ' Ledger types 0 and 5 share one block. In the own-branch case, type 5 adds a filter
            ' keeping only rows whose InstrumentStatus, null read as 0, equals 1.
            If mLedgerType = 0 Or mLedgerType = 5 Then
                ' A pOwnConstBank of 0 names the remitting branch from branchmaster. Any other
                ' value names a constituent bank and branch instead, which changes both the joined
                ' tables and the select list.
                If pOwnConstBank = 0 Then
                    ' The columns and their aliases are what template 110 reads. VchType is a
                    ' constant column: 0 in the ledger 0, 5 and 1 blocks and 1 in the ledger 2, 3
                    ' and 4 blocks.
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus " & _
                        " , f.rembranchcode as RemBrCode, " & _
                        " c.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                        " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                        " f.printStatus,f.favouring,A.Particulars,0 as VchType "
                    ' Each ledger block builds up to two SELECTs. The first is built only when the
                    ' end date is the working date. The second is built only when the start date
                    ' is not the working date. When both are built they are joined with union all.
                    ' Example: a range from the 1st to today builds both; a range of today alone
                    ' builds only the first; a range wholly in the past builds only the second.
                    ' The first SELECT reads Dailytransactions and the second reads tablename, over the same date range.
                    If mEnDate = mWorkingDate Then
                        ' The comma joins tie each transaction to its remittance row by branch,
                        ' date, auto and account number. The users tables are left outer joined,
                        ' so a remittance with no authoriser still appears, with a null Autho1 or
                        ' Autho2.
                        sqlstr = sqlstr2 & " from Dailytransactions A, branchmaster c, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo
                        ' For drafts, the SELECT drops any instrument that already has a matching
                        ' ddpaid row (a count of 0 means none) and any instrument whose
                        ' dupinstrumentstatus is 1. The explicit "is null" test keeps rows where
                        ' that column is null, since "<>1" alone would not match them.
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                            " (select count(*) from ddpaid where f.rembranchcode = branchcode and " & _
                            " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                            " f.instrumentalpha = alphacode) <=0 and " & _
                            " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) "
                        End If
                        ' The remitting-branch range mStBrCode to mEnBrCode is applied to
                        ' f.rembranchcode. After it come the optional ranges and the branch and
                        ' kind filter, then the ledger-5 status condition when mLedgerType is 5.
                        sqlstr &= " and f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1 &
                            IIf(mLedgerType = 5, " and " & GetIsNullForSQL() & "(f.InstrumentStatus,0) = 1 ", "")
                    End If
                    ' These comparisons use full Date values, unlike the text comparison that
                    ' chose tablename, so a time part on either date makes them unequal. The range
                    ' is expected to end on or after its start. A start equal to the working date
                    ' with a different end builds no SELECT in any block.
                    If mStDate <> mWorkingDate Then
                        ' The inner test reduces to whether the end date is the working date, that
                        ' is, whether the first SELECT was built. This places union all only
                        ' between two SELECTs and never at the start of the text.
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        ' The historical SELECT has the same conditions as the daily one, but
                        ' reads the table chosen at the top of the method.
                        sqlstr &= sqlstr2 & " from " & tablename & " A, branchmaster c, trnremitdetails f " & _
                        " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                        " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                        " where f.rembranchcode = c.Code and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                        " a.auto = f.auto and a.acno = f.acno  and a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                        " a.acno = " & mRemitAcNo
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                            " (select count(*) from ddpaid where f.rembranchcode = branchcode and " & _
                            " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                            " f.instrumentalpha = alphacode) <=0 and " & _
                            " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null)"
                        End If
                        sqlstr &= " and f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1 &
                        IIf(mLedgerType = 5, " and " & GetIsNullForSQL() & "(f.InstrumentStatus,0) = 1 ", "")
                    End If
                    ' The ledger phrase is added to the kind word, for example "Telegrafic
                    ' Transfer " becomes "Telegrafic Transfer  All Ledger Types".
                    strType &= " All Ledger Types"
                Else
                    ' The constituent-bank select list inserts RemBkCode and RemBkName before
                    ' RemBrCode and RemBrName, where RemBrName now comes from constituentbranch.
                    ' Its column layout therefore differs from the own-branch list.
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" &
                    ",f.RemConstituentBankCode as RemBkCode," &
                    "c.name as RemBkName,f.RemConstituentBranchCode as RemBrCode, " & _
                    " cb.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                    " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                    " f.printStatus,f.favouring,A.Particulars,0 as VchType "
                    If mEnDate = mWorkingDate Then
                        ' The remitting bank joins constituentbank on BankCode and the remitting
                        ' branch joins constituentbranch on CBrCode; branchmaster is not read in
                        ' this path.
                        sqlstr = sqlstr2 & " from Dailytransactions A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo
                        ' In constituent-bank blocks the ddpaid lookup matches
                        ' f.remconstituentbankcode against ddpaid.branchcode, where own-branch
                        ' blocks match f.rembranchcode.
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                                " (select count(*) from ddpaid where f.remconstituentbankcode = branchcode and " & _
                                " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                                " f.instrumentalpha = alphacode) <=0 and " & _
                                " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) "
                        End If
                        ' The constituent path appends only the range and branch/kind fragments.
                        ' It has no mStBrCode to mEnBrCode filter and no ledger-5 status
                        ' condition, so ledger types 0 and 5 return the same rows here.
                        sqlstr &= " " & sqlstr3 & " " & sqlstr1 & ""
                    End If
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                        " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                        " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                        " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                        " a.auto = f.auto and a.acno = f.acno  and a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                        " a.acno = " & mRemitAcNo
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                                " (select count(*) from ddpaid where f.remconstituentbankcode = branchcode and " & _
                                " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                                " f.instrumentalpha = alphacode) <=0 and " & _
                                " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null)"
                        End If
                        sqlstr &= " " & sqlstr3 & " " & sqlstr1 & ""
                    End If
                    strType &= " All Ledger Types"
                End If
            End If
            ' The issue register keeps only transactions whose status, null read as 0, is 0 and
            ' whose crdr is at most 3. For drafts it also requires the instrument status to be
            ' null or 0, on top of the ddpaid and duplicate exclusions.
            If mLedgerType = 1 Then
                If pOwnConstBank = 0 Then
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                        ",f.rembranchcode as RemBrCode, " & _
                        " c.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                        " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                        " f.printStatus,f.favouring,A.Particulars,0 as VchType "
                    If mEnDate = mWorkingDate Then
                        ' Same two-SELECT pattern as the block above. The status test on a.status
                        ' is what separates this block's daily and historical rows from the
                        ' all-ledger block.
                        sqlstr = sqlstr2 & " from Dailytransactions A, branchmaster c, trnremitdetails f  " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo
                        ' An issued draft counts here only while it is unpaid, not duplicated and
                        ' still at instrument status 0. Any other instrument status, such as 2 or
                        ' 5 used by later blocks, removes it from this register.
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                            " (select count(*) from ddpaid where f.rembranchcode = branchcode and " & _
                            " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                            " f.instrumentalpha = alphacode) <=0 and " & _
                            " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and " & _
                            " (f.instrumentstatus is null or " & GetIsNullForSQL() & "(f.instrumentstatus,0) =0) "
                        End If
                        ' crdr up to 3 is the only direction filter; it is added after the draft
                        ' conditions so that the closing fragments sit at the end of the WHERE
                        ' clause.
                        sqlstr &= " and a.crdr<=3 and " & _
                        " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    ' The historical half mirrors the daily half above, with the same
                    ' issue-register conditions against tablename.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, branchmaster c, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                            " (select count(*) from ddpaid where f.rembranchcode = branchcode and " & _
                            " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                            " f.instrumentalpha = alphacode) <=0 and " & _
                            " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and " & _
                            " (f.instrumentstatus is null or " & GetIsNullForSQL() & "(f.instrumentstatus,0) =0) "
                        End If
                        sqlstr &= " and a.crdr<=3 and " & _
                        " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    ' For example, with mOptType 1 the title prefix becomes "Draft  Issue Register
                    ' ".
                    strType &= " Issue Register "
                Else
                    ' Constituent-bank variant of the issue register, using the same extended
                    ' select list as the other constituent-bank blocks.
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                    ",f.RemConstituentBankCode as RemBkCode," &
                    "c.name as RemBkName,f.RemConstituentBranchCode as RemBrCode, " & _
                    " cb.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                    " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                    " f.printStatus,f.favouring,A.Particulars,0 as VchType "

                    ' This daily SELECT keeps the issue-register status and crdr rules but, like
                    ' every constituent-bank block, has no remitting-branch range.
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                                " (select count(*) from ddpaid where f.remconstituentbankcode = branchcode and " & _
                                " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                                " f.instrumentalpha = alphacode) <=0 and " & _
                                " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and " & _
                                " (f.instrumentstatus is null or " & GetIsNullForSQL() & "(f.instrumentstatus,0) =0) "
                        End If
                        ' The two spaces after "a.crdr<=3" keep the conditions apart when sqlstr3
                        ' is empty.
                        sqlstr &= " and a.crdr<=3  " & sqlstr3 & sqlstr1
                    End If
                    ' The historical half of the constituent issue register is joined to the daily
                    ' half by union all only when both exist.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo
                        If mOptType = 1 Then
                            sqlstr &= " and " & _
                                " (select count(*) from ddpaid where f.remconstituentbankcode = branchcode and " & _
                                " f.instrumentnumber = instrumentnumber and f.acno = acno and " & _
                                " f.instrumentalpha = alphacode) <=0 and " & _
                                " (f.dupinstrumentstatus<>1 or f.dupinstrumentstatus is null) and " & _
                                " (f.instrumentstatus is null or " & GetIsNullForSQL() & "(f.instrumentstatus,0) =0) "
                        End If
                        sqlstr &= " and a.crdr<=3  " & sqlstr3 & sqlstr1
                    End If
                    strType &= " Issue Register "
                End If
            End If
            ' The cancel register keeps remittances with instrument status 2, unpaid status 0
            ' transactions and crdr at most 3. It has no ddpaid or duplicate exclusion for any
            ' instrument kind.
            If mLedgerType = 2 Then
                If pOwnConstBank = 0 Then
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                        ",f.rembranchcode as RemBrCode, " & _
                        " c.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                        " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                        " f.printStatus,f.favouring,A.Particulars,1 as VchType "
                    ' Every condition, including the remitting-branch range and the shared
                    ' fragments, is written into this one expression, so this block has no
                    ' separate draft-only step.
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, branchmaster c, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.instrumentstatus =" & 2 & " and " & _
                            " a.crdr<=3 and " & _
                            " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    ' The historical half repeats the cancel conditions against tablename.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, branchmaster c, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  " & _
                            " and " & GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.instrumentstatus =" & 2 & " and " & _
                            " a.crdr<=3 and " & _
                            " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    strType &= " Cancel Register "
                Else
                    ' Constituent-bank cancel register: status 2 and crdr at most 3, without the
                    ' mStBrCode to mEnBrCode range.
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                    ",f.RemConstituentBankCode as RemBkCode," &
                    "c.name as RemBkName,f.RemConstituentBranchCode as RemBrCode, " & _
                    " cb.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                    " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                    " f.printStatus,f.favouring,A.Particulars,1 as VchType "
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.instrumentstatus =" & 2 & " and " & _
                            " a.crdr<=3  " & _
                            "" & sqlstr3 & sqlstr1
                    End If
                    ' The historical half of the constituent cancel register mirrors the daily
                    ' one.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno  " & _
                            " and " & GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.instrumentstatus =" & 2 & " and " & _
                            " a.crdr<=3  " & _
                            "" & sqlstr3 & sqlstr1
                    End If
                    strType &= " Cancel Register "
                End If
            End If
            ' The duplicate register keeps remittances whose dupinstrumentstatus is 1. Its select
            ' list has no A.BranchCode column and starts at acno, so its column layout differs
            ' from the other blocks. Distinct collapses rows whose selected values are all equal.
            If mLedgerType = 3 Then
                If pOwnConstBank = 0 Then
                    sqlstr2 = " select distinct a.acno as acno, a.trndate," & _
                        "f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus,f.rembranchcode as RemBrCode, " & _
                        " c.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                        " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                        " f.printStatus,f.favouring,A.Particulars,1 as VchType "
                    ' The daily half applies the duplicate flag together with the status-0 and
                    ' crdr rules and the remitting-branch range.
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, branchmaster c, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno   and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.dupinstrumentstatus=1 and " & _
                            " a.crdr<=3 and " & _
                            " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    ' The historical half mirrors the daily duplicate SELECT; union all keeps any
                    ' rows that appear in both halves, since distinct works within each SELECT.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, branchmaster c, trnremitdetails f " & _
                        " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                        " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                        " where f.rembranchcode = c.Code and " & _
                        " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                        " a.auto = f.auto and a.acno = f.acno  and " & _
                        GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                        " a.acno = " & mRemitAcNo & " and " & _
                        " f.dupinstrumentstatus=1 and " & _
                        " a.crdr<=3 and " & _
                        " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    ' For example, mOptType 2 gives the title prefix "Mail Transfer  Duplicate
                    ' Register ".
                    strType &= " Duplicate Register "
                Else
                    ' The constituent-bank duplicate register also omits A.BranchCode and keeps
                    ' distinct.
                    sqlstr2 = " select distinct a.acno as acno, a.trndate," & _
                    "f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                    ",f.RemConstituentBankCode as RemBkCode," &
                    "c.name as RemBkName,f.RemConstituentBranchCode as RemBrCode, " & _
                    " cb.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                    " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                    " f.printStatus,f.favouring,A.Particulars,1 as VchType "
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno   and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.dupinstrumentstatus=1 and " & _
                            " a.crdr<=3  " & _
                            "" & sqlstr3 & sqlstr1
                    End If
                    ' Historical half of the constituent duplicate register, against tablename.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                        " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                        " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                        " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and " & _
                        " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                        " a.auto = f.auto and a.acno = f.acno  and " & _
                        GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                        " a.acno = " & mRemitAcNo & " and " & _
                        " f.dupinstrumentstatus=1 and " & _
                        " a.crdr<=3 " & _
                        "" & sqlstr3 & sqlstr1
                    End If
                    strType &= " Duplicate Register "
                End If
            End If
            ' The revalidation register keeps remittances with instrument status 5, with the same
            ' status-0, crdr and remitting-branch rules as the cancel register.
            If mLedgerType = 4 Then
                If pOwnConstBank = 0 Then
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                        ",f.rembranchcode as RemBrCode, " & _
                        " c.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                        " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                        " f.printStatus,f.favouring,A.Particulars,1 as VchType "
                    ' The daily half holds every revalidation condition in one expression.
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, branchmaster c, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.rembranchcode = c.Code and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno   and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.instrumentstatus =5 and " & _
                            " a.crdr<=3 and " & _
                            " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    ' The historical half mirrors the daily revalidation SELECT.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, branchmaster c, trnremitdetails f " & _
                        " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                        " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                        " where f.rembranchcode = c.Code and " & _
                        " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                        " a.auto = f.auto and a.acno = f.acno   and " & _
                        GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                        " a.acno = " & mRemitAcNo & " and " & _
                        " f.instrumentstatus =5 and " & _
                        " a.crdr<=3 and " & _
                        " f.rembranchcode between " & mStBrCode & " and " & mEnBrCode & sqlstr3 & sqlstr1
                    End If
                    strType &= " ReValidate Register "
                Else
                    ' Constituent-bank revalidation register, using the extended select list
                    ' without a remitting-branch range.
                    sqlstr2 = " select A.BranchCode,a.acno, a.trndate,f.instrumentnumber," & GetIsNullForSQL() & "(f.InstrumentStatus,0) as InstrumentStatus" & _
                    ",f.RemConstituentBankCode as RemBkCode," &
                    "c.name as RemBkName,f.RemConstituentBranchCode as RemBrCode, " & _
                    " cb.name as RemBrName,a.amount,a.crdr,f.commission,f.exchange, " & _
                    " a1.alphacode as Autho1,a2.alphacode as Autho2, " & _
                    " f.printStatus,f.favouring,A.Particulars,1 as VchType "
                    If mEnDate = mWorkingDate Then
                        sqlstr = sqlstr2 & " from Dailytransactions A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                            " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                            " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                            " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and " & _
                            " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                            " a.auto = f.auto and a.acno = f.acno   and " & _
                            GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                            " a.acno = " & mRemitAcNo & " and " & _
                            " f.instrumentstatus =5 and " & _
                            " a.crdr<=3  " & _
                            "" & sqlstr3 & sqlstr1
                    End If
                    ' Historical half of the constituent revalidation register.
                    If mStDate <> mWorkingDate Then
                        If mStDate <> mWorkingDate And mEnDate = mWorkingDate Then
                            sqlstr &= " union all "
                        End If
                        sqlstr &= sqlstr2 & " from " & tablename & " A, constituentbank c, constituentbranch cb, trnremitdetails f " & _
                        " LEFT OUTER JOIN users a1 ON f.authorisesign1 = a1.code " & _
                        " LEFT OUTER JOIN users a2 ON f.authorisesign2 =a2.code  " & _
                        " where f.remconstituentbankcode = c.BankCode and f.RemConstituentBranchCode=cb.CBrCode and " & _
                        " a.branchcode = f.branchcode And a.TrnDate = f.TrnDate and " & _
                        " a.auto = f.auto and a.acno = f.acno   and " & _
                        GetIsNullForSQL() & "(a.status,0)=0 and  a.TrnDate Between '" & GetDateStringForSQL(mStDate, False) & "' and '" & GetDateStringForSQL(mEnDate, False) & "' and " & _
                        " a.acno = " & mRemitAcNo & " and " & _
                        " f.instrumentstatus =5 and " & _
                        " a.crdr<=3  " & _
                        "" & sqlstr3 & sqlstr1
                    End If
                    strType &= " ReValidate Register "
                End If
            End If
            ' The ordering clause is added after all blocks. Only ledger types 0 to 5 build a
            ' SELECT, so for any other value sqlstr holds just this clause. Oracle gets the bare
            ' column name and other databases the f-qualified one.
            If DBType = DataBaseTypeEnum.Oracle Then
                sqlstr &= " order by instrumentnumber"
            Else
                sqlstr &= " order by f.instrumentnumber"
            End If

            ' The text is logged under a name tagged with the ledger type before it runs, so a
            ' failing query is still recorded.
            AddToLog("getRemmitanceQuery-" & mLedgerType, sqlstr)
            DtReport = OpenDataTable(sqlstr, "", True)
            ' An empty result returns Nothing without loading the template and leaves blndata
            ' unchanged.
            If DtReport.Rows.Count <= 0 Then Return Nothing
            ' Template 110 is loaded as a Crystal report. If it cannot be loaded the call returns
            ' Nothing, even though rows were found.
            If ObjcallReports.GetReport(110, RptFileTypeEnum.Crystal, True) Then
                With ObjcallReports.m_Report
                    ' The rows feed the template's first table, so the column aliases in every
                    ' select list must match what the template expects.
                    .Database.Tables(0).SetDataSource(DtReport)

                    ' Only the caption of Text4 differs between the three kinds. The title joins
                    ' strType, the date range and the working date, each formatted as dd/MMM/yyyy.
                    Select Case mOptType
                        Case 1
                            CType(.ReportDefinition.ReportObjects("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DD N0"
                            ' For example, a draft issue register gives a title of "Draft  Issue
                            ' Register  Date Between " followed by the start date, " To ", the end
                            ' date, " Taken As On " and the working date. With DDChk 1, these are
                            ' the instrument's own first and last dates.
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strType & " Date Between " & mStDate.ToString("dd/MMM/yyyy") & " To " & mEnDate.ToString("dd/MMM/yyyy") & " Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        Case 2
                            CType(.ReportDefinition.ReportObjects("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "MT N0"
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strType & " Date Between " & mStDate.ToString("dd/MMM/yyyy") & " To " & mEnDate.ToString("dd/MMM/yyyy") & " Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")
                        Case 3
                            CType(.ReportDefinition.ReportObjects("Text4"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "TT N0"
                            CType(.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strType & " Date Between " & mStDate.ToString("dd/MMM/yyyy") & " To " & mEnDate.ToString("dd/MMM/yyyy") & " Taken As On " & mWorkingDate.ToString("dd/MMM/yyyy")

                    End Select
                    ' The branch header text comes from gStrRepHeader, which is not set in this
                    ' method.
                    CType(.ReportDefinition.ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    ' The system-date line uses the machine clock at print time, not the working
                    ' date passed in.
                    CType(.ReportDefinition.ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " " & TimeOfDay
                    ' The user line shows the caller's user id and terminal id separated by " / ".
                    CType(.ReportDefinition.ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & userid & " / " & terminalid
                End With
                ' blndata is set only after the data source and texts are in place, so True means
                ' a fully prepared report.
                blndata = True
            Else
                Return Nothing
            End If
            ' The returned object is the same m_Report that was bound and labelled in the With
            ' block.
            getRemmitanceQuery = ObjcallReports.m_Report
        Catch ex As Exception
            ' Any failure, from the date lookup, the query or the report objects, is wrapped by
            ' LANVOVEXError with this method's name and g_modName and then thrown.
            Throw LANVOVEXError(ex, "getRemmitanceQuery", g_modName, True)
        End Try
    End Function
End Class
