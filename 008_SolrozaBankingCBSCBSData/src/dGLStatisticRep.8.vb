' Reads and prepares report definitions: report headers in STREPORTMST, their numbered lines in
' STMAP, the accounts linked to each line in STMAPACNO, and saved figures in RPTGLSTATISTIC and
' RPTGLSTMANUAL. Most methods build SQL by joining the caller's values into the text and pass it
' to OpenDataTable from the inherited DataCommon. Failures usually come back as Nothing, False or
' 0 rather than as exceptions. CalcFormual evaluates a line's formula against a temporary table: a
' BETWEEN range becomes a SQL SUM, while other formulas are split at brackets and each piece goes
' to GetFormulaAmt, which reduces operators one at a time through GetFormulaAmt2.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Partial Public Class dGLStatisticRep
    Inherits DataCommon

    ''' <summary>
    ''' Returns the STMAP lines of one report ordered by line number, with an extra empty GACNo
    ''' column added by the query, and reads the STMAPACNO account rows for each line. An empty
    ''' result is still returned as an empty table after clearing strError, unlike GetStMap, which
    ''' returns Nothing. Any failure is rethrown through LANVOVEXError rather than swallowed.
    ''' </summary>
    Public Function GetSTMapGrid(ByVal intRepNo As Short) As DataTable
        Try
            Dim objDtSTMap As New DataTable
            Dim strSql As String
            Dim rRow As DataRow
            Dim objdtResult As DataTable
            Dim strACNo As String
            Dim rowAC As DataRow

            strSql = "select almno,almdesc,almflag,flagvalue,isprint,netfigas,newpagebef,specialfld," & _
                    "autobrwise,refno,branchcode,riskper,convfct,stdratio,showwodecimal,showwornd," & _
                    "rndeffect,refrepno,chkrndforno1,chkrndforno2,crind,drind,showlr,'' as GACNo" & _
                    " from stmap where repno=" & intRepNo & " order by repno,almno"

            objDtSTMap = OpenDataTable(strSql, TableName, True)
            With objDtSTMap
                If objDtSTMap.Rows.Count > 0 Then

                    For Each rRow In objDtSTMap.Rows
                        objdtResult = New DataTable
                        ' One STMAPACNO query runs per mapping line, so a report with n lines
                        ' costs n+1 queries.
                        strSql = "SELECT ACNOS," & _
                                    "ACPERCN,BALCRDR FROM STMAPACNO WHERE REPNO=" & intRepNo & _
                                    " AND ALMNO=" & rRow("ALMNo")
                        objdtResult = OpenDataTable(strSql, TableName, True)
                        ' Joining the value with "" before Val turns DBNull into 0, so a null flag
                        ' is treated as not 1.
                        If Val(rRow("ALMFLAG") & "") = 1 Then
                            strACNo = ""
                            With objdtResult
                                For Each rowAC In objdtResult.Rows
                                    ' Each linked account adds "acno:percent:crdr;", e.g. rows
                                    ' (101,100,1) and (102,50,2) give "101:100:1;102:50:2;", and
                                    ' the trailing ";" is then cut off.
                                    strACNo = strACNo & rowAC("AcNos") & ":" & rowAC("aCPERCN") & ":" & rowAC("BALCRDR") & ";"
                                Next
                                objdtResult = Nothing
                            End With
                            If strACNo <> "" Then
                                strACNo = Left(strACNo, Len(strACNo) - 1)
                            End If
                        End If
                    Next
                    Call UpdateDataTable(objDtSTMap)
                    Return objDtSTMap
                Else
                    strError = ""
                    Return objDtSTMap
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSTMapGrid", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Exposes the varWDate field as an untyped Object, with no conversion on get or set.
    ''' </summary>
    Public Property varWorkingDate() As Object
        Get
            varWorkingDate = varWDate
        End Get
        Set(ByVal Value As Object)
            varWDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Gives callers read and write access to the strError text that methods such as GetSTMapGrid
    ''' set.
    ''' </summary>
    Public Property strErr() As String
        Get
            Return strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs the caller's full query and reports True when it returns any row. Because every
    ''' exception yields False, a malformed query looks the same as "no duplicate found".
    ''' </summary>
    Public Function ChkDuplicate(ByVal StrChkQry As String) As Boolean
        Try
            Dim ObjDT As DataTable
            Dim ObjRW As DataRow
            Dim dtblResult As DataTable

            ObjDT = New DataTable
            ObjDT = OpenDataTable(StrChkQry, TableName, True)
            With ObjDT
                If .Rows.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End With
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Joins STREPORTMST to STMAP on REPNO so each mapping line carries its report's title, header,
    ''' footer and branch settings. A report with no lines gives an empty table, and an error gives
    ''' Nothing.
    ''' </summary>
    Public Function ShowChkLst(ByVal intRepNo As Short) As DataTable
        Try
            Dim intRes As Integer
            Dim dtblResult, objDtCrDrFlg As DataTable
            Dim strSql, stDefa As String
            Dim ObjRw As DataRow
            dtblResult = New DataTable
            strSql = "select a.repno,a.title,a.descr,a.repheader," & _
               "a.repfooter,b.almno,b.almdesc,b.almflag," & _
               "b.flagvalue,b.isprint,b.netfigas,b.specialfld,b.autobrwise,b.refno," & _
               "b.branchcode,a.forallbranches,a.repmerge," & _
               "b.riskper,b.convfct,b.stdratio,b.showwodecimal," & _
               "b.showwornd,b.rndeffect,b.refrepno,b.chkrndforno1, b.chkrndforno2 , b.crind, b.drind" & _
               " from streportmst a,stmap b where a.repno=b.repno " & _
               " and a.repno=" & intRepNo & " order by a.repno,b.almno"

            dtblResult = OpenDataTable(strSql, TableName, True)
            Return dtblResult

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns every STMAPACNO column for one report, ordered so each line's accounts stay grouped
    ''' together; Nothing on error.
    ''' </summary>
    Public Function ShowChkLstSubRep(ByVal intRepNo As Short) As DataTable
        Try
            Dim dtblResult As DataTable
            Dim strSql As String
            dtblResult = New DataTable
            strSql = dbHelper.GetSelectQuery("STMAPACNO") & " WHERE REPNO=" & intRepNo & " ORDER BY REPNO,ALMNO"
            dtblResult = OpenDataTable(strSql, TableName, True)
            Return dtblResult
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Account list for selection, ordered by account type and then number; Nothing on error.
    ''' </summary>
    Public Function FillAC() As DataTable
        Try
            Dim strSql As String
            Dim dtblResult As DataTable
            strSql = "SELECT A.ACTYPE,A.ACNO,A.NAME FROM accounts A " & _
                        "where branchcode =9999 " & _
                        "ORDER BY A.ACTYPE,A.ACNO"
            dtblResult = New DataTable
            dtblResult = OpenDataTable(strSql, TableName, True)
            Return dtblResult
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' repNo is placed into the SQL as given, so it must hold a bare report number.
    ''' </summary>
    Public Function ShowFieldPickList(ByVal repNo As String) As DataTable
        Try
            Dim dtblResult As DataTable

            Dim strSql As String
            dtblResult = New DataTable
            ' Bracketed aliases are not valid Oracle identifiers, so Oracle gets plain alias names
            ' while other databases get captions with spaces and punctuation; callers that read
            ' columns by name must allow for both spellings.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSql = " Select ALMNO AS NDTLNo, ALMDESC AS Description,ISPRINT AS PrintYesNo From STMAP " & _
                         "WHERE REPNO=" & repNo & " Order By ALMNO"
            Else

                strSql = " Select ALMNO AS [NDTL No.], ALMDESC AS [Description],ISPRINT AS [Print?] From STMAP " & _
                         "WHERE REPNO=" & repNo & " Order By ALMNO"
            End If
            dtblResult = OpenDataTable(strSql, TableName, True)
            Return dtblResult
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists reports for selection, leaving out the two report numbers held by
    ''' enumSTRepType.BalanceSheet and enumSTRepType.ProfitAndLoss.
    ''' </summary>
    Public Function ShowGLPLReportPickList() As DataTable
        Try
            Dim dtblResult As DataTable
            Dim strSql As String
            dtblResult = New DataTable
            strSql = " Select REPNO AS [Report No.], TITLE ,DESCR AS [DESCRIPTION] From STREPORTMST " & _
                     "WHERE REPNO NOT IN (" & enumSTRepType.BalanceSheet & "," & enumSTRepType.ProfitAndLoss & ") Order By REPNO"
            dtblResult = OpenDataTable(strSql, TableName, True)
            Return dtblResult
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Reads one STREPORTMST row and passes back its ForAllBranches flag and REPMERGE text through
    ''' the ByRef arguments, returning True when the row exists. When no row matches, the function
    ''' ends without a Return and so yields False, leaving both arguments as the caller set them.
    ''' </summary>
    Public Function GetSTRepDetail(ByVal mRepNo As Object, ByRef BranchInd As Boolean, ByRef strMergeRep As String) As Boolean
        Try
            Dim strSql As String
            Dim rsMain As DataTable
            rsMain = New DataTable
            strSql = dbHelper.GetSelectQuery("STREPORTMST") & " WHERE REPNO=" & mRepNo
            rsMain = OpenDataTable(strSql, "", True)
            If rsMain.Rows.Count > 0 Then
                With rsMain
                    If .Rows.Count > 0 Then
                        ' A DBNull flag becomes False; otherwise the column text is converted to
                        ' Boolean, and text that cannot convert throws, which the Catch turns into
                        ' False.
                        BranchInd = IIf(IsDBNull(.Rows(0)("ForAllBranches")), False, .Rows(0)("ForAllBranches") & "")
                        strMergeRep = .Rows(0)("REPMERGE") & ""
                    End If
                End With
                Return True
            Else
                rsMain = Nothing
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike ShowChkLst, this returns Nothing rather than an empty table when the report has no
    ''' lines, so callers must test for Nothing.
    ''' </summary>
    Public Function GetStMap(ByVal intRepNo As Short) As DataTable
        Try
            Dim dtblResult As DataTable
            Dim strSql, strTmp As String

            dtblResult = New DataTable
            dtblResult = New DataTable
            strTmp = "REPNO,ALMNO,ALMDESC,ALMFLAG,FLAGVALUE,ISPRINT,NETFIGAS,NEWPAGEBEF,SPECIALFLD,AUTOBRWISE,REFNO,BRANCHCODE,RISKPER,CONVFCT,STDRATIO," & _
                    "SHOWWODECIMAL,SHOWWORND,RNDEFFECT," & _
                    "REFREPNO,CHKRNDFORNO1,CHKRNDFORNO2,CRIND,DRIND,SHOWLR"
            strSql = "SELECT " & strTmp & " FROM STMAP WHERE REPNO=" & intRepNo & " ORDER BY REPNO,ALMNO"

            dtblResult = OpenDataTable(strSql, TableName, True)
            If dtblResult.Rows.Count <= 0 Then
                Return Nothing
            Else
                Return dtblResult
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' strRepNo is a comma-separated list placed inside IN (...), e.g. "3,7" reads the lines of
    ''' reports 3 and 7, with rows grouped by report and then line.
    ''' </summary>
    Public Function GetStMap1(ByVal strRepNo As String) As DataTable
        Try
            Dim dtblResult As DataTable
            Dim strSql, strTmp As String

            dtblResult = New DataTable
            dtblResult = New DataTable
            strTmp = "REPNO,ALMNO,ALMDESC,ALMFLAG,FLAGVALUE,ISPRINT,NETFIGAS,NEWPAGEBEF,SPECIALFLD,AUTOBRWISE,REFNO,BRANCHCODE,RISKPER,CONVFCT,STDRATIO," & _
                    "SHOWWODECIMAL,SHOWWORND,RNDEFFECT," & _
                    "REFREPNO,CHKRNDFORNO1,CHKRNDFORNO2,CRIND,DRIND,SHOWLR"
            strSql = "SELECT " & strTmp & " FROM STMAP WHERE REPNO in (" & strRepNo & ") ORDER BY REPNO,ALMNO"

            dtblResult = OpenDataTable(strSql, TableName, True)
            If dtblResult.Rows.Count <= 0 Then
                Return Nothing
            Else
                Return dtblResult
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the saved RPTGLSTATISTIC rows for one report, or Nothing when none exist or the
    ''' query fails.
    ''' </summary>
    Public Function GetGLFillData(ByVal intRepNo As Short) As DataTable
        Try
            Dim strSql As String
            Dim tmpRs As New DataTable

            tmpRs = New DataTable
            tmpRs = OpenDataTable(dbHelper.GetSelectQuery("RPTGLSTATISTIC") & " WHERE REPNO=" & intRepNo, "", True)
            If tmpRs.Rows.Count <= 0 Then
                Return Nothing
            Else
                Return tmpRs
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Runs any query text passed in from outside; an empty result and an error both give Nothing,
    ''' so callers cannot tell them apart.
    ''' </summary>
    Public Function getRecSet(ByVal strString As String) As DataTable
        'this function is used as a function externally
        Try
            Dim strSql, strTmp As String
            Dim tmpRs As New DataTable

            tmpRs = New DataTable
            tmpRs = OpenDataTable(strString, TableName, True)
            If tmpRs.Rows.Count <= 0 Then
                Return Nothing
            Else
                Return tmpRs
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' A blank name counts as success without touching the database. If DropTableExist reports
    ''' False, Exit Function leaves the default False as the result, and any exception also gives
    ''' False.
    ''' </summary>
    Public Function DeleteTmpTable(ByVal mTableNm As String) As Boolean
        Try
            If Trim(mTableNm) <> "" Then
                If Not DropTableExist(mTableNm, True) Then
                    Exit Function
                End If
                Return True
            Else
                Return True
            End If
        Catch ex As Exception
            DeleteTmpTable = False
        End Try
    End Function
    ''' <summary>
    ''' The report date goes into the SQL as unquoted yyyyMMdd digits, so REPDATE must hold
    ''' eight-digit numeric dates. No rows gives an empty table, and an error gives Nothing.
    ''' </summary>
    Public Function GetSec18Details(ByVal RepDt As Date, ByVal intRepNo As Short) As DataTable
        Try
            Dim dtblResult As DataTable
            Dim strSql As String

            dtblResult = New DataTable
            strSql = dbHelper.GetSelectQuery("RPTGLSTMANUAL") & " WHERE REPDATE=" & Format(RepDt, "yyyyMMdd") _
                        & " AND REPNO=" & intRepNo & " ORDER BY ALMNO"
            dtblResult = OpenDataTable(strSql, TableName, True)
            Return dtblResult

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Computes an amount for a mapping line from a formula over a temporary table. The fields in
    ''' AmtFields are processed in turn, but DBAmt is overwritten on each pass, so the returned
    ''' amount is the one for the last field. Any early Exit Function or exception returns 0.
    ''' </summary>
    Public Function CalcFormual(ByVal AmtFields As String, _
                    ByVal SearchFld As String, ByVal vTmpTable As String, _
                    ByVal strFormula As String, ByVal WhereCond As String) As Double
        Dim rsAmt As DataTable
        Dim strFlds() As String
        Dim intCnt, i As Long
        Dim AmtLength() As Long
        Dim ClosingLength() As Long
        Dim DBAmt As Double
        Dim k As Integer
        Dim strFormula1 As String
        Dim strField As String

        Try
            ' Leaves room for 21 bracket groups (indexes 0 to 20); more opening brackets raise an
            ' index error, which the Catch turns into 0.
            ReDim AmtLength(20)
            ReDim ClosingLength(20)
            strFlds = Split(AmtFields, ",")
            For i = 0 To UBound(strFlds)
                strFormula1 = strFormula
                If Trim(strFormula) = "" Then
                    DBAmt = 0

                ElseIf Left(strFormula, 7) = "BETWEEN" Then
                    rsAmt = New DataTable
                    ' A BETWEEN formula goes straight into SQL, e.g. SearchFld ACNO with "BETWEEN
                    ' 100 AND 199" sums the field over that range, ANDed after any WhereCond.
                    strField = "Select SUM(" & strFlds(i) & ") AS TOT1 from " _
                                & vTmpTable & " WHERE " _
                                & IIf(WhereCond = "", "", WhereCond & " AND ") & SearchFld & " " & strFormula
                    rsAmt = OpenDataTable(strField, "", True)
                    If rsAmt.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    ' A SUM over no rows yields NULL, which Val of the joined empty text turns
                    ' into 0.
                    DBAmt = Val(rsAmt.Rows(0)("TOT1") & "")
                Else
                    rsAmt = New DataTable
                    ' Other formulas need the values row by row, so SearchFld and the amount field
                    ' are loaded for GetFormulaAmt to work on.
                    rsAmt = OpenDataSet("dtAMT", "Select " & SearchFld & "," _
                                   & strFlds(i) & " from " _
                                   & vTmpTable & IIf(WhereCond = "", "", " WHERE " & WhereCond))
                    If rsAmt.Rows.Count <= 0 Then
                        Exit Function
                    End If
                    ' The first scan records the positions of "(" in AmtLength, with k as the
                    ' index of the last one found; k stays -1 when the formula has no brackets.
                    k = -1
                    While True
                        If k = -1 Then
                            If InStr(1, strFormula, "(") > 0 Then
                                k = k + 1
                                AmtLength(k) = InStr(1, strFormula, "(")
                            Else
                                Exit While
                            End If
                        ElseIf AmtLength(k) - 1 = 0 Then
                            If InStr(2, strFormula, "(") > 0 Then
                                k = k + 1
                                AmtLength(k) = InStr(2, strFormula, "(")
                            Else
                                Exit While
                            End If
                        Else
                            If InStr(k + 1, strFormula, "(") > 0 Then
                                k = k + 1
                                AmtLength(k) = InStr(CInt(AmtLength(k) - 1), strFormula, "(")
                            Else
                                Exit While
                            End If
                        End If
                    End While

                    ' intCnt keeps the last group index, because the closing scan below runs k
                    ' back down to -1.
                    intCnt = k
                    If k <> -1 Then
                        While True
                            If k = -1 Then
                                Exit While
                            Else
                                ' Each group's closing position is the first ")" after its
                                ' opening, e.g. "(A+B)*C" gives opening 1 and closing 5.
                                ClosingLength(k) = InStr(CInt(AmtLength(k)), strFormula, ")")
                                k = k - 1
                            End If
                        End While
                    End If
                    If intCnt > -1 Then
                        ' Groups are replaced from rightmost to leftmost, so that splicing a
                        ' result into strFormula1 does not shift groups still to the left, whose
                        ' positions were measured on the unchanged strFormula.
                        For k = intCnt To 0 Step -1
                            If AmtLength(k) = 0 Then
                                Exit For
                            Else
                                ' Takes the text between the brackets; for "(A+B)*C" this is
                                ' Mid(f, 2, 5-1-1) = "A+B".
                                Dim strFormula2 As String = Mid(strFormula, AmtLength(k) + 1, ClosingLength(k) - AmtLength(k) - 1)
                                If GetFormulaAmt(rsAmt, DBAmt, strFormula2, SearchFld, strFlds(i)) = False Then Exit Function
                                ' The group is replaced by its amount as text, turning "(A+B)*C"
                                ' into "<amount>*C" for the final evaluation.
                                strFormula1 = Left(strFormula1, AmtLength(k) - 1) & Trim(DBAmt) & Mid(strFormula1, ClosingLength(k) + 1)

                                ' A leading minus from a negative amount is marked as "M" so that
                                ' GetFormulaAmt's search for "-" does not take it as subtraction.
                                If Left(strFormula1, 1) = "-" Then
                                    strFormula1 = "M" & Mid(strFormula1, 2)
                                End If
                            End If
                        Next
                    End If

                    ' The whole formula, now holding no bracket groups, is evaluated to give DBAmt
                    ' for this field.
                    If GetFormulaAmt(rsAmt, DBAmt, strFormula1, SearchFld, strFlds(i)) = False Then Exit Function
                End If
            Next
            Return DBAmt
        Catch ex As Exception
            CalcFormual = 0
        End Try
    End Function
    ''' <summary>
    ''' Evaluates a formula with no brackets into DBAmt. The loop hands GetFormulaAmt2 the first "*"
    ''' while any remain, then "/", then "+", then "-", together with its position. The loop ends
    ''' only once Str holds none of the four, so each GetFormulaAmt2 call must remove the operator
    ''' it handles. A failure from GetFormulaAmt2 or an exception returns False.
    ''' </summary>
    Private Function GetFormulaAmt(ByRef rsAmt As DataTable, _
             ByRef DBAmt As Double, ByVal strFormula1 As String, _
             ByVal SearchFld As String, ByVal GetValueFld As String) As Boolean
        'You will get the Formula without Parenthesis 
        Try
            Dim tmp As Long
            Dim Str As String
            Str = strFormula1
            While True
                If InStr(1, Str, "*") > 0 Then
                    tmp = InStr(1, Str, "*")
                    If GetFormulaAmt2(rsAmt, DBAmt, Str, tmp, "*", SearchFld, GetValueFld) = False Then
                        Exit Function
                    End If

                ElseIf InStr(1, Str, "/") > 0 Then
                    tmp = InStr(1, Str, "/")
                    If GetFormulaAmt2(rsAmt, DBAmt, Str, tmp, "/", SearchFld, GetValueFld) = False Then
                        Exit Function
                    End If


                ElseIf InStr(1, Str, "+") > 0 Then

                    tmp = InStr(1, Str, "+")
                    If GetFormulaAmt2(rsAmt, DBAmt, Str, tmp, "+", SearchFld, GetValueFld) = False Then
                        Exit Function
                    End If

                ElseIf InStr(1, Str, "-") > 0 Then
                    tmp = InStr(1, Str, "-")
                    If GetFormulaAmt2(rsAmt, DBAmt, Str, tmp, "-", SearchFld, GetValueFld) = False Then
                        Exit Function
                    End If

                Else
                    Exit While
                End If
            End While
            ' The last call passes position Len+1 with "+" so that GetFormulaAmt2 also handles the
            ' single term left in Str.
            If GetFormulaAmt2(rsAmt, DBAmt, Str, Len(Str) + 1, "+", SearchFld, GetValueFld) = False Then
                Exit Function
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
End Class
