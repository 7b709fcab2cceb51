' Reads and saves ChargesSubPattern rows, each identified by a PatternNo and SubPatternNo pair,
' and answers lookups that join them to ChargesMaster, BranchMaster and BrGradeAcTypeCharges.
' Branch-based queries reach sub patterns through branch grade: the grade selects
' BrGradeAcTypeCharges rows for a charge, and their PatternNo picks the sub patterns. Text keys
' have single quotes doubled before being placed in SQL literals, while numeric keys are
' concatenated directly. InsertUpdateRecord numbers new rows before saving them.
Option Explicit On

Imports Solroza.Banking
Imports System
Imports Solroza.Banking.CBS.CBSData.DataCommon

Imports Solroza.Banking.CBS.CBSData.DBConnection
Imports System.Data
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Public Class dChargesSubPattern
    Inherits DataCommon

    Private Const TableName As String = "ChargesSubPattern"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChargesSubPattern"

    Public Function GetRecord(ByRef pPatternNo As String, ByRef pSubPatternNo As String, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank sQuery builds a lookup on both keys that also drops rows with status 9. A
            ' null status passes through the second branch of the OR; any other status passes when
            ' the GetIsNullForSQL expression over it differs from 9. The built text is returned
            ' through the ByRef sQuery.
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery("chargessubpattern") & _
                         " where PatternNo = '" & Replace(pPatternNo, "'", "''") & _
                         "'  and SubPatternNo = '" & Replace(pSubPatternNo, "'", "''") & _
                         "'  and (" & GetIsNullForSQL() & "(status,0) <> 9 or status is null) "
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function IsValidPattern(ByRef pPatternNo As String, Optional ByRef sQuery As String = "") As Boolean
        Dim dt As New DataTable, sSql As String
        Try
            ' Only existence matters here. Any matching row makes the result True, and no rows
            ' leaves the function's default False through Exit Try.
            sSql = " Select distinct PatternNo from chargessubpattern " & _
                    " where patternno = '" & Replace(pPatternNo, "'", "''") & "' "
            dt = OpenDataTable(sSql, TableName, True)
            If dt.Rows.Count = 0 Then Exit Try
            IsValidPattern = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidPattern", gModuleName, True)
        End Try

    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lAuto As Integer
        Try

            ' New rows need an Auto value before UpdateDataTable inserts them. Numbering starts
            ' from GetNextAutoNo and rises by one per Added row in table order, so a start of 41
            ' with three added rows gives 41, 42 and 43. Modified, deleted and unchanged rows keep
            ' their Auto.
            lAuto = GetNextAutoNo(TableName)
            For Each row As DataRow In dt.Rows
                If row.RowState = DataRowState.Added Then ' New Record
                    row("Auto") = lAuto
                    lAuto = lAuto + 1
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListForPatternNos() As DataTable
        Try
            Dim sSql As String = " Select distinct patternno from ChargesSubPattern  "
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNos", gModuleName, True)
        End Try
    End Function

    Public Function GetListForPatternNosDesc() As DataTable
        Try
            ' The join equates a sub pattern's PatternNo with a ChargesMaster ChargesNo. Each
            ' listed pattern number therefore carries the description of the charge with that same
            ' number, and pattern numbers with no matching charge are left out.
            Dim sSql As String = " select distinct c.PatternNo,cm.Description  from chargessubpattern c ,chargesmaster cm where c.PatternNo = cm.ChargesNo "
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForPatternNosDesc", gModuleName, True)
        End Try
    End Function

    Public Function GetSubPatListForPatternNos(ByVal pPatterNo As String) As DataTable
        Try
            ' Returns distinct pairs of SubPatternNo and Description for one pattern, so repeated
            ' rows collapse into one.
            Dim sSql As String = " Select distinct Subpatternno,description from ChargesSubPattern " & _
                                 " where patternno = '" & Replace(pPatterNo, "'", "''") & "' "
            Return (OpenDataTable(sSql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPatListForPatternNos", gModuleName, True)
        End Try

    End Function

    Public Function GetDATAForPatternNos(ByVal pPatternNo As String) As DataTable
        Try
            ' Returns every column of every sub pattern for the pattern, including rows with
            ' status 9 that GetRecord leaves out.
            Dim sSql As String = dbHelper.GetSelectQuery("ChargesSubPattern ") & _
                                 " where patternno = '" & Replace(pPatternNo, "'", "''") & "' "
            Return (OpenDataTable(sSql, TableName, True))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDATAForPatternNos", gModuleName, True)
        End Try

    End Function

    Public Function GetUnAuthorisedList() As DataTable
        Try
            Dim sQuery As String
            sQuery = dbHelper.GetSelectQuery(TableName) & " where (status is null or status = 0)"
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        End Try
    End Function
    Public Function GetSubPatternListForAcMst(ByVal pBrGrade As Integer, ByVal pChgGrp As Byte) As DataTable
        Try
            ' A sub pattern qualifies when BrGradeAcTypecharges maps its PatternNo to the given
            ' branch grade and to a charge whose ChargesMaster GroupCode equals pChgGrp. DISTINCT
            ' collapses the duplicates that arise when several such mapping rows share one
            ' pattern.
            Dim sSql As String = " Select distinct a.PatternNo,a.SubPatternNo,a.Description " & _
                                 " from chargessubpattern a, " & _
                                 " BrGradeAcTypecharges b , chargesmaster c " & _
                                 " where a.patternno = b.patternno " & _
                                 "  and b.chargesNo = c.ChargesNo " & _
                                 " and c.groupcode = " & pChgGrp & _
                                 " and b.BranchGrade = " & pBrGrade & " "
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPatternListForAcMst", gModuleName, True)
        End Try
    End Function
    Public Function GetSubPatternListForTrn(ByVal pBrGrade As Integer, ByVal pChgGrp As Byte) As DataTable
        Try
            ' Uses the same joins and filters as GetSubPatternListForAcMst but without DISTINCT. A
            ' sub pattern therefore appears once per matching BrGradeAcTypecharges row, for
            ' example twice if its pattern is mapped to the grade for two account types.
            Dim sSql As String = " Select a.PatternNo,a.SubPatternNo,a.Description " & _
                                 " from chargessubpattern a, " & _
                                 " BrGradeAcTypecharges b , chargesmaster c " & _
                                 " where a.patternno = b.patternno " & _
                                 "  and b.chargesNo = c.ChargesNo " & _
                                 " and c.groupcode = " & pChgGrp & _
                                 " and b.BranchGrade = " & pBrGrade
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPatternListForTrn", gModuleName, True)
        End Try
    End Function

    Public Function GetListByChargeId(ByVal pChargeId As Integer, ByVal pBranchId As Integer,
                                      Optional ByVal pAcType As Integer = 0,
                                      Optional ByVal pCurrencyCode As String = "",
                                      Optional ByVal pCheckBankPara As Boolean = True) As DataTable
        Try
            Dim sSql As String
            Dim lflgAcTypeWiseCharges As Boolean
            ' Account-type and currency filters apply only when pAcType is non-zero and
            ' pCurrencyCode is non-blank. In that case pCheckBankPara decides whether
            ' getAcTypeWiseCharges is consulted or the filters are forced on. For example, pAcType
            ' 3 with currency "USD" and pCheckBankPara False always filters, and pAcType 0 never
            ' does, whatever the currency.
            If pAcType <> 0 And pCurrencyCode.Trim <> "" Then
                If pCheckBankPara = True Then
                    lflgAcTypeWiseCharges = getAcTypeWiseCharges()
                Else
                    lflgAcTypeWiseCharges = True
                End If
            Else
                lflgAcTypeWiseCharges = False
            End If

            If lflgAcTypeWiseCharges Then
                ' The branch code resolves to its branch grade, which together with the charge
                ' number picks BrGradeAcTypeCharges rows whose PatternNo selects the sub patterns.
                ' This branch further restricts those rows to the account type and the trimmed
                ' currency code.
                sSql = " Select distinct a.PatternNo,a.SubPatternNo,a.Description , a.ApplyAmtType " & _
                                     " from ChargesSubPattern a, BranchMaster b, BrGradeAcTypeCharges c " & _
                                     " where b.branchgrade =  c.branchgrade " & _
                                     " and b.code = " & pBranchId & _
                                     " and c.chargesno= " & pChargeId & _
                                     " and a.patternno = c.patternno" & _
                                     " and c.actype = " & pAcType & _
                                     " and c.currencycode = '" & Replace(pCurrencyCode.Trim, "'", "''") & "'"
            Else
                ' Uses the same joins without the account-type and currency filters, so patterns
                ' mapped for any account type or currency of the branch grade are returned.
                sSql = " Select distinct a.PatternNo,a.SubPatternNo,a.Description , a.ApplyAmtType " & _
                " from ChargesSubPattern a, BranchMaster b, BrGradeAcTypeCharges c " & _
                " where b.branchgrade =  c.branchgrade " & _
                " and b.code = " & pBranchId & _
                " and c.chargesno= " & pChargeId & _
                " and a.patternno = c.patternno "
            End If

            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByChargeId", gModuleName, True)
        End Try
    End Function

    Public Function GetBaseTypeForPatSubPat(ByVal pPatterNo As String, ByVal pSubPatternNo As String) As EnumClass.ChgApplyAmtTypeEnum
        Dim dt As New DataTable
        Dim sQuery As String
        Try
            ' Looks up by both keys without the status filter that GetRecord applies, and only the
            ' first row's ApplyAmtType is used.
            sQuery = dbHelper.GetSelectQuery("chargessubpattern") & _
                     " where patternno = '" & Replace(pPatterNo, "'", "''") & "' " & _
                     " and subpatternno = '" & Replace(pSubPatternNo, "'", "''") & "'"

            dt = OpenDataTable(sQuery, TableName, True)
            ' With no match, the function returns the enum's zero value. Otherwise ApplyAmtType
            ' goes through Val and CInt before the cast, so a stored 2 becomes the member whose
            ' value is 2.
            If dt.Rows.Count = 0 Then Exit Try
            GetBaseTypeForPatSubPat = CType(CInt(Val(dt.Rows(0).Item("ApplyAmtType"))), EnumClass.ChgApplyAmtTypeEnum)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBaseTypeForPatSubPat", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            ' Returns distinct PatternNo, SubPatternNo and Description triples across the whole
            ' table, with no status filter.
            Dim sSql As String = " Select distinct PatternNo,SubPatternNo,Description " & _
                                 " from chargessubpattern "
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    Public Function GetListByChargeIdNew(ByVal pChargeId As Integer, ByVal pBranchId As Integer) As DataTable
        Try
            Dim sSql As String
            ' String concatenation syntax differs by database: Oracle uses || and the other branch
            ' uses +. Both build a single Pattern column, such as "P1^2" from PatternNo "P1" and
            ' SubPatternNo "2", so the pair can be recovered by splitting on the caret. The joins
            ' match the unfiltered branch of GetListByChargeId.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sSql = " Select distinct a.PatternNo || '^' || a.SubPatternNo as Pattern,a.Description , a.ApplyAmtType " & _
                                     " from ChargesSubPattern a, BranchMaster b, BrGradeAcTypeCharges c " & _
                                     " where b.branchgrade =  c.branchgrade " & _
                                     " and b.code = " & pBranchId & _
                                     " and c.chargesno= " & pChargeId & _
                                     " and a.patternno = c.patternno "
            Else
                sSql = " Select distinct a.PatternNo + '^' + a.SubPatternNo as Pattern,a.Description , a.ApplyAmtType " & _
                        " from ChargesSubPattern a, BranchMaster b, BrGradeAcTypeCharges c " & _
                        " where b.branchgrade =  c.branchgrade " & _
                        " and b.code = " & pBranchId & _
                        " and c.chargesno= " & pChargeId & _
                        " and a.patternno = c.patternno "
            End If
            Return (OpenDataTable(sSql, TableName, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByChargeId", gModuleName, True)
        End Try
    End Function

End Class
