' Builds the liability side of a trial balance report by appending rows to the report table named
' strMainTable, walking the general ledger chart in strTableName group by group. Account numbers
' are offsets from 9999001000000: a thousand block forms a group and a hundred block inside it
' forms a subgroup, and the accounts below each subgroup parent are its leaves; each level with a
' nonzero balance gets heading, detail and total rows. When bTrialBalForAllBranches is set, each
' account's balance is broken down per branch from a BranchGLPL table or the dated balances table,
' optionally narrowed to pBranchCode and its child branches; otherwise each account gets one line
' of rbal plus pclg. After each block the report table is saved with UpdateDataTableOpenConn and
' reread in srno order, because later steps write subtotals, line types and the main total onto
' its newest row. Row numbers come from the lngSrNo counter held outside the method, so srno keeps
' rising across calls.
Imports System.Data
Imports System.Transactions

Imports System.Data.OracleClient

Imports Solroza.Banking.CBS.Interface.Functions
Imports Solroza.Banking.CBS.CBSEnums.EnumData
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class dTrialBalance
    Inherits DataCommon

#Region "Protected/Private/Pre defined Functions"

    ''' <summary>
    ''' pBranchCode only has an effect when bInclExtensionCounter is set. It then limits every
    ''' branch breakdown to that branch and to branches whose parentbranch is that branch; with the
    ''' default of 0 the filter matches branch code 0 and its children.
    ''' </summary>
    Private Sub CreateLiabilitySide(Optional ByVal pBranchCode As Long = 0)
        Dim rsTrail As DataTable
        Dim rsAcHead As DataTable
        Dim rsBalanceSheet As DataTable
        Dim drNewRow As DataRow
        Dim vrGetBalance As System.Object
        Dim tclLiability As System.Object
        Dim vrFromAcno As System.Object
        Dim vrToAcNo As System.Object
        Dim strGLPLTable As String = ""
        Dim intCount As Integer
        Dim rsProfitAndLossBranchWise As DataTable
        Dim strSql As String
        Dim dblindex As Double
        ' Holds the running total of every amount written under the current group, head row
        ' included, and ends up in MainTotal on the group's closing row.
        Dim lngHeadOpeningBalance As Object
        Dim rsChildBranchWise As DataTable
        Dim rsAcHeadParentCode As DataTable
        Dim rw As DataRow, rwchild As DataRow, rwsubchild As DataRow, rwAcHead As DataRow, rwBalanceSheet As DataRow
        Dim GrandparentAcno As Object, ParentAcno As Object, AcCode As Object
        Dim bHasChildTransaction As Boolean
        Dim bHasSubChildTransaction As Boolean
        Dim Subtotal As Object
        Dim dTransGrandTotal As Decimal

        Try
            ' The report table is loaded once up front so that NewRow has its columns; every later
            ' change goes through this table and it is then reread.
            rsTrail = OpenDataTable("Select * from " & strMainTable & _
                                    " order by srno", strMainTable, False)
            ' Group numbers are the thousands block of the offset from 9999001000000. The filter
            ' floors the quotient too, so every offset from 50000 to 50999 stays in group 50 here.
            rsAcHead = OpenDataTable("select distinct floor((acno-9999001000000)/1000) from " & strTableName & _
                                     " where actype=1 and floor((acno-9999001000000)/1000 )<=50", strTableName, False)
            ' Each group G covers offsets G*1000 to G*1000+999. Groups whose whole block sums to
            ' zero produce no rows at all.
            For Each rw In rsAcHead.Rows
                GrandparentAcno = rw(0)
                lngHeadOpeningBalance = 0
                intCount = 0
                ' For example, G = 12 gives the range 9999001012000 to 9999001012999, which holds
                ' the head account and every account of the group.
                vrFromAcno = 9999001000000.0 + (GrandparentAcno * 1000)
                vrToAcNo = 9999001000000.0 + (((GrandparentAcno + 1) * 1000) - 1)
                ' The balance table is recreated for each query; the previous one is cleared and
                ' disposed first.
                If Not rsBalanceSheet Is Nothing Then
                    rsBalanceSheet.Clear()
                    rsBalanceSheet.Dispose()
                    rsBalanceSheet = Nothing
                End If
                ' A null rbal or pclg counts as zero through the database's null-replacement
                ' function, so an account holding only one of the two still adds to the sum.
                rsBalanceSheet = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & _
                                        strTableName & " where acno between " & vrFromAcno & _
                                        " and " & vrToAcNo, strTableName, False)
                If rsBalanceSheet.Rows.Count = 0 Then
                    vrGetBalance = 0
                Else
                    ' A SUM over no matching rows returns one row holding null. Appending an empty
                    ' string and passing the result through Val turns that null into 0, so an
                    ' empty group is skipped by the next test.
                    vrGetBalance = Val(rsBalanceSheet.Rows(0)(0) & "")
                End If
                If vrGetBalance <> 0 Then

                    If Not rsBalanceSheet Is Nothing Then
                        rsBalanceSheet.Clear()
                        rsBalanceSheet.Dispose()
                        rsBalanceSheet = Nothing
                    End If
                    ' Reads only the head account at offset G*1000 for the group heading. If the
                    ' chart has no such account the heading is left out, but the subgroups below
                    ' are still processed.
                    rsBalanceSheet = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & _
                                                   "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & _
                                            "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg from " & strTableName & _
                                            " where acno = " & (GrandparentAcno * 1000) + 9999001000000.0, strTableName, False)

                    If rsBalanceSheet.Rows.Count > 0 Then
                        drNewRow = rsTrail.NewRow
                        ' Every appended row takes the next value of lngSrNo, which fixes its
                        ' place when the table is reread by srno.
                        lngSrNo = lngSrNo + 1
                        drNewRow("Srno") = lngSrNo
                        drNewRow("Flag") = "AAAA"
                        ' Column 0 holds the offset, e.g. 12000 for group 12, and column 1 shows
                        ' "12 " followed by the head name. Str puts a sign space in front of the
                        ' number, which Trim removes.
                        drNewRow(0) = GrandparentAcno * 1000
                        drNewRow(1) = Trim(Str(GrandparentAcno & "")) & Space(1) & _
                                    Trim(rsBalanceSheet.Rows(0)("Name") & "")
                        drNewRow(2) = rsBalanceSheet.Rows(0)("rbal") + _
                                        rsBalanceSheet.Rows(0)("pclg")
                        lngHeadOpeningBalance = lngHeadOpeningBalance + drNewRow(2)
                        rsTrail.Rows.Add(drNewRow)
                    End If
                    ' Saving and rereading stores the heading before the subgroups are added. The
                    ' reread takes its table name from the disposed instance, which still carries
                    ' it.
                    UpdateDataTableOpenConn(rsTrail)
                    If Not rsTrail Is Nothing Then
                        rsTrail.Clear()
                        rsTrail.Dispose()
                    End If
                    rsTrail = OpenDataTable("Select * from " & rsTrail.TableName & _
                                            " Order By srno", rsTrail.TableName, False)


                    ' Yields the hundreds digit of each account inside the group. For G = 12,
                    ' offsets 12001 to 12999 minus 12000 give 1 to 999, and flooring over 100
                    ' gives subgroups 0 to 9. The head at 12000 itself is outside the range.
                    strSql = "select distinct floor(((acno-9999001000000)-" & (GrandparentAcno * 1000) & ")/100) as subacno from  " & _
                                strTableName & " where acno - 9999001000000 between " & GrandparentAcno * 1000 + 1 & _
                                " and " & ((GrandparentAcno + 1) * 1000) - 1

                    If Not rsChildBranchWise Is Nothing Then
                        rsChildBranchWise.Clear()
                        rsChildBranchWise.Dispose()
                    End If
                    rsChildBranchWise = OpenDataTable(strSql, strTableName, False)


                    ' Subtotal and intCount restart for each subgroup, so the intCount tests
                    ' further down reflect only the subgroup visited last.
                    For Each rwchild In rsChildBranchWise.Rows
                        Subtotal = 0
                        intCount = 0
                        ParentAcno = rwchild(0)
                        ' Both bounds are built from rw(0) rather than GrandparentAcno, because
                        ' GrandparentAcno is overwritten with deeper offsets inside this loop. For
                        ' G = 12 and subgroup 3, AcCode is 9999001012399 and ParentAcno on the
                        ' next line becomes 9999001012300.
                        AcCode = ((ParentAcno + 1) * 100) - 1 + 9999001000000.0 + (rw(0) * 1000)
                        ParentAcno = ParentAcno * 100 + 9999001000000.0 + (rw(0) * 1000)

                        If Not rsBalanceSheet Is Nothing Then
                            rsBalanceSheet.Clear()
                            rsBalanceSheet.Dispose()
                        End If
                        rsBalanceSheet = OpenDataTable("select sum(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0)) from " & _
                                                strTableName & " where acno between " & ParentAcno & _
                                                " and " & AcCode, strTableName, False)

                        If rsBalanceSheet.Rows.Count = 0 Then
                            tclLiability = 0
                        Else
                            tclLiability = Val(rsBalanceSheet.Rows(0)(0) & "")
                        End If
                        ' Subgroups whose hundred block sums to zero are skipped entirely: they
                        ' get no heading, no leaves and no subtotal.
                        If tclLiability <> 0 Then
                            ' Get parent account name from chart of account master
                            If Not rsBalanceSheet Is Nothing Then
                                rsBalanceSheet.Clear()
                                rsBalanceSheet.Dispose()
                            End If
                            rsBalanceSheet = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & _
                                                           "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & _
                                                           "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg,BranchCode from " & strTableName & _
                                                           " where acno = " & ParentAcno, strTableName, False)
                            ' Keeps a second reference to the parent row's table. rsBalanceSheet
                            ' is later reassigned for the leaf accounts without this table being
                            ' disposed, so the parent name stays readable through
                            ' rsAcHeadParentCode until it is dropped at the end of the subgroup.
                            rsAcHeadParentCode = rsBalanceSheet
                            If rsBalanceSheet.Rows.Count > 0 Then
                                ' This is the offset of the subgroup parent, e.g. 12300, and it is
                                ' used as column 0 for the parent's rows.
                                GrandparentAcno = rsAcHeadParentCode.Rows(0)("Acno") - 9999001000000.0

                                'group is subgroup or not

                                If GroupIsSubGroup(rsTrail, CInt(GrandparentAcno)) = False Then

                                    'branch & gl wise pl
                                    bHasChildTransaction = False
                                    ' In branch-wise mode the parent gets a heading, one row per
                                    ' branch with a nonzero closing balance, and a total row.
                                    ' dTransGrandTotal restarts so the total row covers only this
                                    ' parent's branches.
                                    If bTrialBalForAllBranches = True Then
                                        dTransGrandTotal = 0
                                        ' For the current working date, the live closing balances
                                        ' in BranchGLPL are used. When blnBalanceBeforePLInit is
                                        ' set and a table named BranchGLPL plus the trial date's
                                        ' four-digit year exists, that table is read instead.
                                        If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                            strGLPLTable = "BranchGLPL"
                                            If blnBalanceBeforePLInit = True Then
                                                strGLPLTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(strGLPLTable, False) = False Then
                                                    strGLPLTable = "BranchGLPL"
                                                End If
                                            End If
                                            strSql = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                          " from " & strGLPLTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                          " and bg.acno=" & rsAcHeadParentCode.Rows(0)("Acno")
                                            ' With extension counters included, only pBranchCode
                                            ' and the branches whose parentbranch is pBranchCode
                                            ' are listed.
                                            If bInclExtensionCounter = True Then
                                                strSql &= " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            strSql &= " order by bg.branchcode"
                                        Else
                                            ' For any other date, the closing balance comes from
                                            ' the balances table on that trndate, joined to
                                            ' branchglpl and branchmaster on account and branch.
                                            ' When blnBalanceBeforePLInit is set and the year
                                            ' table exists, it replaces the whole query.
                                            strSql = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" & _
                                         " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" & _
                                         " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & rsAcHeadParentCode.Rows(0)("Acno") & _
                                         " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"
                                            If blnBalanceBeforePLInit = True Then
                                                strGLPLTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(strGLPLTable, False) = True Then
                                                    strSql = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                         " from " & strGLPLTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                         " and bg.acno=" & rsAcHeadParentCode.Rows(0)("Acno")
                                                End If
                                            End If

                                            If bInclExtensionCounter = True Then
                                                strSql &= " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            strSql &= " order by bg.branchcode"
                                        End If
                                        ' strGLPLTable is still empty on the other-date path when
                                        ' blnBalanceBeforePLInit is off. It is filled in here
                                        ' because OpenDataTable receives it as the table name.
                                        If Trim(strGLPLTable & "") = "" Then strGLPLTable = "branchglpl"
                                        If Not rsProfitAndLossBranchWise Is Nothing Then
                                            rsProfitAndLossBranchWise.Clear()
                                            rsProfitAndLossBranchWise.Dispose()
                                        End If
                                        rsProfitAndLossBranchWise = OpenDataTable(strSql, strGLPLTable, False)

                                        ' No row at all is written for the parent when no branch
                                        ' matches the query.
                                        If rsProfitAndLossBranchWise.Rows.Count > 0 Then
                                            GrandparentAcno = rsAcHeadParentCode.Rows(0)("Acno") - 9999001000000.0
                                            drNewRow = rsTrail.NewRow
                                            lngSrNo = lngSrNo + 1
                                            drNewRow("Srno") = lngSrNo
                                            drNewRow("Flag") = "AAAA"
                                            drNewRow(0) = GrandparentAcno
                                            drNewRow(1) = Space(2) & Trim(rsAcHeadParentCode.Rows(0)("Name") & "")
                                            rsTrail.Rows.Add(drNewRow)
                                            ' Branches with a zero balance are left out. Each
                                            ' nonzero one adds to the subgroup Subtotal, the group
                                            ' total and this parent's dTransGrandTotal.
                                            For Each rwAcHead In rsProfitAndLossBranchWise.Rows
                                                If rwAcHead("rbal") <> 0 Then
                                                    bHasChildTransaction = True
                                                    drNewRow = rsTrail.NewRow
                                                    lngSrNo = lngSrNo + 1
                                                    drNewRow("Srno") = lngSrNo
                                                    drNewRow("Flag") = "AAAA"
                                                    drNewRow(0) = GrandparentAcno
                                                    drNewRow(1) = Space(7) & rwAcHead("BranchCode") & "-" & rwAcHead("Name")
                                                    drNewRow(2) = rwAcHead("rbal")
                                                    Subtotal = Subtotal + drNewRow(2)
                                                    lngHeadOpeningBalance = lngHeadOpeningBalance + drNewRow(2)
                                                    dTransGrandTotal = dTransGrandTotal + rwAcHead("rbal")
                                                    rsTrail.Rows.Add(drNewRow)
                                                End If
                                            Next
                                            ' Without extension counters the total row is always
                                            ' written; with them, only when at least one branch
                                            ' had a nonzero balance. Its amount goes into the
                                            ' SubTotal column, not into column 2.
                                            If bInclExtensionCounter = False Or (bInclExtensionCounter = True And bHasChildTransaction = True) Then
                                                drNewRow = rsTrail.NewRow
                                                lngSrNo = lngSrNo + 1
                                                drNewRow("Srno") = lngSrNo
                                                drNewRow("Flag") = "AAAA"
                                                GrandparentAcno = rsAcHeadParentCode.Rows(0)("Acno") - 9999001000000.0
                                                drNewRow(0) = GrandparentAcno
                                                ' Right keeps the last three digits of the offset,
                                                ' e.g. 12300 gives "300", followed by the parent
                                                ' name and " - Total".
                                                drNewRow(1) = Space(2) & Right(Trim(Str(GrandparentAcno & "")), 3) & Space(1) & Trim(rsAcHeadParentCode.Rows(0)("Name") & "") & " - Total"
                                                drNewRow("SubTotal") = dTransGrandTotal
                                                rsTrail.Rows.Add(drNewRow)
                                            End If
                                        End If
                                    Else
                                        ' Single-branch mode writes one parent row whose amount is
                                        ' the parent's own rbal plus pclg. Its label has three
                                        ' spaces of indent and the last three offset digits.
                                        drNewRow = rsTrail.NewRow
                                        lngSrNo = lngSrNo + 1
                                        drNewRow("Srno") = lngSrNo
                                        drNewRow("Flag") = "AAAA"
                                        drNewRow(0) = GrandparentAcno
                                        drNewRow(1) = Space(3) & Right(Trim(Str(GrandparentAcno & "")), 3) & Space(1) & Trim(rsAcHeadParentCode.Rows(0)("Name") & "")
                                        drNewRow(2) = rsAcHeadParentCode.Rows(0)("rbal") + rsAcHeadParentCode.Rows(0)("pclg")
                                        Subtotal = Subtotal + drNewRow(2)
                                        lngHeadOpeningBalance = lngHeadOpeningBalance + drNewRow(2)
                                        rsTrail.Rows.Add(drNewRow)
                                    End If


                                End If

                            End If
                            ' Selects the leaf accounts of the subgroup, from ParentAcno + 1 up to
                            ' AcCode in account order, e.g. 9999001012301 to 9999001012399.
                            rsBalanceSheet = OpenDataTable("select acno,name,(" & GetIsNullForSQL() & "(rbal,0)+" & GetIsNullForSQL() & "(pclg,0))," & GetIsNullForSQL() & "(rbal,0) as rbal," & GetIsNullForSQL() & "(pclg,0) as pClg,BranchCode from " & strTableName & _
                                                         " where acno between " & ParentAcno + 1 & " and " & AcCode & " order by acno", strTableName, False)

                            ' intCount counts the leaves that get a branch breakdown; more than
                            ' one leads to a separate subtotal row below.
                            intCount = 0
                            For Each rwsubchild In rsBalanceSheet.Rows
                                bHasChildTransaction = False
                                bHasSubChildTransaction = False
                                If bTrialBalForAllBranches = True Then
                                    dTransGrandTotal = 0
                                    ' With extension counters on, every leaf is queried even at a
                                    ' zero combined balance, because its balance under the
                                    ' filtered branches is what decides. Every leaf passing this
                                    ' test is counted in intCount.
                                    If rwsubchild("rbal") + rwsubchild("pclg") <> 0 Or bInclExtensionCounter = True Then
                                        intCount = intCount + 1
                                        ' Uses the same table choice as for the parent row above,
                                        ' applied to the leaf account.
                                        If CDate(vrTrialBalDate) = CDate(vrWorkingDate) Then
                                            strGLPLTable = "BranchGLPL"
                                            If blnBalanceBeforePLInit = True Then
                                                strGLPLTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(strGLPLTable, False) = False Then
                                                    strGLPLTable = "BranchGLPL"
                                                End If
                                            End If
                                            strSql = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                          " from " & strGLPLTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                          " and bg.acno=" & rwsubchild("Acno")
                                            If bInclExtensionCounter = True Then
                                                strSql &= " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            strSql &= " order by bg.branchcode"
                                        Else
                                            strSql = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bl.closingbalance,0) as rbal" & _
                                         " from branchglpl bg,branchmaster br,balances bl where bg.branchcode=br.code" & _
                                         " and bg.acno=bl.acno and bg.branchcode=bl.branchcode and bl.branchcode=br.code and bg.acno=" & rwsubchild("Acno") & _
                                         " and bl.trndate='" & GetDateStringForSQL(CDate(vrTrialBalDate), False) & "'"
                                            If blnBalanceBeforePLInit = True Then
                                                strGLPLTable = "BranchGLPL" & CDate(vrTrialBalDate).ToString("yyyy")
                                                If CheckTableExists(strGLPLTable, False) = True Then
                                                    strSql = "select bg.branchcode,br.name," & GetIsNullForSQL() & "(bg.closingbalance,0) as rbal" & _
                                         " from " & strGLPLTable & " bg,branchmaster br where bg.branchcode=br.code" & _
                                         " and bg.acno=" & rwsubchild("Acno")
                                                End If
                                            End If

                                            If bInclExtensionCounter = True Then
                                                strSql &= " and ((br.code=" & pBranchCode & ") or ( br.parentbranch=" & pBranchCode & "))"
                                            End If
                                            strSql &= " order by bg.branchcode"
                                        End If
                                        ' Gives the empty table name a value on the other-date
                                        ' path, as for the parent query.
                                        If Trim(strGLPLTable & "") = "" Then strGLPLTable = "branchglpl"
                                        If Not rsProfitAndLossBranchWise Is Nothing Then
                                            rsProfitAndLossBranchWise.Clear()
                                            rsProfitAndLossBranchWise.Dispose()
                                        End If
                                        rsProfitAndLossBranchWise = OpenDataTable(strSql, strGLPLTable, False)

                                        ' When extension counters are on, this tests rbal alone,
                                        ' without pclg, so a leaf whose balance sits only in pclg
                                        ' gets no rows.
                                        If bInclExtensionCounter = False Or (bInclExtensionCounter = True And rwsubchild("rbal") <> 0) Then
                                            bHasChildTransaction = True
                                            bHasSubChildTransaction = True
                                            ' Writes the leaf heading row with four spaces of
                                            ' indent; the branch rows that follow carry the same
                                            ' offset in column 0.
                                            GrandparentAcno = rwsubchild("Acno") - 9999001000000.0
                                            drNewRow = rsTrail.NewRow
                                            lngSrNo = lngSrNo + 1
                                            drNewRow("Srno") = lngSrNo
                                            drNewRow("Flag") = "AAAA"
                                            drNewRow(0) = GrandparentAcno
                                            drNewRow(1) = Space(4) & Trim(rwsubchild("Name") & "")
                                            rsTrail.Rows.Add(drNewRow)

                                            ' Each nonzero branch balance becomes a row labelled
                                            ' "code-name" with seven spaces of indent. It is added
                                            ' to Subtotal, lngHeadOpeningBalance and this leaf's
                                            ' dTransGrandTotal.
                                            For Each rwBalanceSheet In rsProfitAndLossBranchWise.Rows
                                                If rwBalanceSheet("rbal") <> 0 Then
                                                    If bInclExtensionCounter = True AndAlso bHasChildTransaction = False Then
                                                        GrandparentAcno = rwsubchild("Acno") - 9999001000000.0
                                                        drNewRow = rsTrail.NewRow
                                                        lngSrNo = lngSrNo + 1
                                                        drNewRow("Srno") = lngSrNo
                                                        drNewRow("Flag") = "AAAA"
                                                        drNewRow(0) = GrandparentAcno
                                                        drNewRow(1) = Space(4) & Trim(rsAcHeadParentCode.Rows(0)("Name") & "")
                                                        bHasChildTransaction = True
                                                        bHasSubChildTransaction = True
                                                        rsTrail.Rows.Add(drNewRow)
                                                    End If

                                                    drNewRow = rsTrail.NewRow
                                                    lngSrNo = lngSrNo + 1
                                                    drNewRow("Srno") = lngSrNo
                                                    drNewRow("Flag") = "AAAA"
                                                    drNewRow(0) = GrandparentAcno
                                                    drNewRow(1) = Space(7) & rwBalanceSheet("BranchCode") & "-" & rwBalanceSheet("Name")
                                                    drNewRow(2) = rwBalanceSheet("rbal")
                                                    Subtotal = Subtotal + drNewRow(2)
                                                    lngHeadOpeningBalance = lngHeadOpeningBalance + drNewRow(2)
                                                    dTransGrandTotal = dTransGrandTotal + rwBalanceSheet("rbal")
                                                    rsTrail.Rows.Add(drNewRow)
                                                End If
                                            Next
                                            ' The leaf's total row shows the last two offset
                                            ' digits, e.g. 12345 gives "45". Its SubTotal is the
                                            ' sum of that leaf's branch rows only.
                                            If bInclExtensionCounter = False Or (bInclExtensionCounter = True And bHasSubChildTransaction = True) Then
                                                drNewRow = rsTrail.NewRow
                                                lngSrNo = lngSrNo + 1
                                                drNewRow("Srno") = lngSrNo
                                                drNewRow("Flag") = "AAAA"
                                                GrandparentAcno = rwsubchild("Acno") - 9999001000000.0
                                                drNewRow(0) = GrandparentAcno
                                                drNewRow(1) = Space(4) & Right(Trim(Str(GrandparentAcno & "")), 2) & Space(1) & Trim(rwsubchild("Name") & "") & " - Total"
                                                drNewRow("SubTotal") = dTransGrandTotal
                                                rsTrail.Rows.Add(drNewRow)
                                            End If
                                        End If

                                    End If
                                Else
                                    ' Single-branch mode lists a leaf only when rbal plus pclg is
                                    ' nonzero, using five spaces of indent and the last two offset
                                    ' digits.
                                    If rwsubchild("rbal") + rwsubchild("pclg") <> 0 Then
                                        GrandparentAcno = rwsubchild("Acno") - 9999001000000.0
                                        drNewRow = rsTrail.NewRow
                                        lngSrNo = lngSrNo + 1
                                        drNewRow("Srno") = lngSrNo
                                        drNewRow("Flag") = "AAAA"
                                        drNewRow(0) = GrandparentAcno
                                        drNewRow(1) = Space(5) & Right(Trim(Str(GrandparentAcno & "")), 2) & Space(1) & Trim(rwsubchild("Name") & "")
                                        drNewRow(2) = rwsubchild("rbal") + rwsubchild("pclg")
                                        Subtotal = Subtotal + drNewRow(2)
                                        lngHeadOpeningBalance = lngHeadOpeningBalance + drNewRow(2)
                                        rsTrail.Rows.Add(drNewRow)
                                    End If
                                End If
                            Next

                            ' The subgroup's rows are saved and reread so that the last-row checks
                            ' below see the newest row by srno.
                            UpdateDataTableOpenConn(rsTrail)
                            If Not rsTrail Is Nothing Then
                                rsTrail.Clear()
                                rsTrail.Dispose()
                            End If
                            rsTrail = OpenDataTable("Select * from " & rsTrail.TableName & _
                                                    " Order By srno", rsTrail.TableName, False)
                            ' When the last row's Amount equals the subgroup Subtotal, e.g. a
                            ' subgroup with a single leaf of 500, the Amount is cleared so the
                            ' figure appears once, in SubTotal. Val turns a null Amount into 0 for
                            ' the comparison.
                            If Val(rsTrail.Rows(rsTrail.Rows.Count - 1)("Amount") & "") = Subtotal Then
                                rsTrail.Rows(rsTrail.Rows.Count - 1)("Amount") = 0
                            End If

                            ' When more than one leaf got a branch breakdown, a blank-labelled row
                            ' is added to carry the subgroup subtotal. Otherwise the subtotal is
                            ' written onto the last existing row. The line type is Next_Line when
                            ' blnCompressed is set and Page_Break otherwise.
                            If bTrialBalForAllBranches = True And intCount > 1 Then
                                drNewRow = rsTrail.NewRow
                                lngSrNo = lngSrNo + 1
                                drNewRow("Srno") = lngSrNo
                                drNewRow("Flag") = "AAAA"
                                GrandparentAcno = GrandparentAcno
                                drNewRow(0) = GrandparentAcno
                                drNewRow(1) = " "
                                drNewRow(2) = 0
                                drNewRow("SubTotal") = Subtotal
                                If blnCompressed = True Then
                                    drNewRow("LineType") = ern_Such_Line_Type.Next_Line
                                Else
                                    drNewRow("LineType") = ern_Such_Line_Type.Page_Break
                                End If
                                rsTrail.Rows.Add(drNewRow)
                                ' This save also stores the Amount cleared above, since both
                                ' changes are in the table just reread.
                                UpdateDataTableOpenConn(rsTrail)
                            Else
                                ' The subtotal and line type go onto the newest row in place, and
                                ' the table is then saved and reread.
                                rsTrail.Rows(rsTrail.Rows.Count - 1)("SubTotal") = Subtotal
                                If blnCompressed = True Then
                                    rsTrail.Rows(rsTrail.Rows.Count - 1)("LineType") = ern_Such_Line_Type.Next_Line
                                Else
                                    rsTrail.Rows(rsTrail.Rows.Count - 1)("LineType") = ern_Such_Line_Type.Page_Break
                                End If
                                UpdateDataTableOpenConn(rsTrail)
                                If Not rsTrail Is Nothing Then
                                    rsTrail.Clear()
                                    rsTrail.Dispose()
                                End If
                                rsTrail = OpenDataTable("Select * from " & rsTrail.TableName & " Order By srno", rsTrail.TableName, False)
                            End If
                            ' Subtotal restarts and the parent reference is dropped before the
                            ' next subgroup.
                            Subtotal = 0
                            rsAcHeadParentCode = Nothing
                        End If
                    Next

                    ' After all subgroups of the group, the table is saved and reread once more so
                    ' the group total can be placed.
                    UpdateDataTableOpenConn(rsTrail)
                    If Not rsTrail Is Nothing Then
                        rsTrail.Clear()
                        rsTrail.Dispose()
                    End If
                    rsTrail = OpenDataTable("Select * from " & rsTrail.TableName & _
                                            " Order By srno", rsTrail.TableName, False)
                    If rsTrail.Rows.Count > 0 Then
                        ' When intCount, as left by the last subgroup visited, is above one in
                        ' branch-wise mode, the row whose SrNo equals lngSrNo is searched for.
                        ' Otherwise the last row of the table is used. Since the table is ordered
                        ' by srno, both choices aim at the newest row.
                        If bTrialBalForAllBranches = True And intCount > 1 Then
                            For dblindex = 0 To rsTrail.Rows.Count - 1
                                If rsTrail.Rows(CInt(dblindex))("SrNo") = lngSrNo Then Exit For
                            Next
                        Else
                            dblindex = rsTrail.Rows.Count - 1
                        End If
                        ' MainTotal receives the total of every amount written under the group,
                        ' and Page_End replaces the line type set for its last subgroup, marking
                        ' the group's closing row.
                        rsTrail.Rows(CInt(dblindex))("MainTotal") = lngHeadOpeningBalance
                        rsTrail.Rows(CInt(dblindex))("LineType") = ern_Such_Line_Type.Page_End
                        UpdateDataTableOpenConn(rsTrail)
                    End If
                    ' Resets the total so the next group starts from zero.
                    lngHeadOpeningBalance = 0
                End If
            Next
        Catch ex As Exception
            ' Any failure is wrapped with this method's name and the module name and then
            ' rethrown.
            Throw LANVOVEXError(ex, "CreateLiabilitySide", gModuleName, True)
        Finally
            ' Every table this method opened is cleared and disposed, whether or not an error
            ' occurred.
            If Not rsBalanceSheet Is Nothing Then
                rsBalanceSheet.Clear()
                rsBalanceSheet.Dispose()
                rsBalanceSheet = Nothing
            End If
            If Not rsProfitAndLossBranchWise Is Nothing Then
                rsProfitAndLossBranchWise.Clear()
                rsProfitAndLossBranchWise.Dispose()
                rsProfitAndLossBranchWise = Nothing
            End If
            If Not rsTrail Is Nothing Then
                rsTrail.Clear()
                rsTrail.Dispose()
                rsTrail = Nothing
            End If
            If Not rsAcHead Is Nothing Then
                rsAcHead.Clear()
                rsAcHead.Dispose()
                rsAcHead = Nothing
            End If
            If Not rsChildBranchWise Is Nothing Then
                rsChildBranchWise.Clear()
                rsChildBranchWise.Dispose()
                rsChildBranchWise = Nothing
            End If
        End Try
    End Sub

#End Region

End Class
