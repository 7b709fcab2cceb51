' Stores statistic report definitions: report master rows in STREPORTMST, report line mappings in
' STMAP and per-account breakdowns of a mapping in STMAPACNO. Each data method builds SQL and
' hands it to the helpers ExecuteCommand, ExecuteQuery, OpenDataTable and UpdateDataTable to run.
' Deletes go child-first: DeleteRecord calls MapDeleteRecord to clear STMAP and STMAPACNO before
' it removes the master row. MapUpdateData writes the STMAP row, then clears and rebuilds that
' mapping's STMAPACNO rows from a delimited flag value. Each of the four data methods catches
' every exception and returns False instead of throwing.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.Transactions
Imports System.Data.OleDb
Imports System
Imports Solroza.Banking.CBS.Enumerations

Partial Public Class dGLStatisticRep
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGLStatisticRep"
    Private strError As String
    Private varWDate As Object

    '------------------------------------------------------------------------------
    '   Error Handler Event
    '------------------------------------------------------------------------------
    Public Event errorHandler(ByVal strErrorMessage As String, ByVal lngErrNumber As Integer, _
                            ByVal strPara As String)
    ''' <summary>
    ''' Takes an Integer named Maximum, so a listener receives an upper bound for progress display.
    ''' </summary>
    Public Event ShowProgress(ByVal Maximum As Integer)

    ''' <summary>
    ''' Consecutive Short indexes from 0 to 24 under the GRD prefix; inserting one in the middle
    ''' would shift every later value.
    ''' </summary>
    Private Const GRDREPNO As Short = 0
    Private Const GRDNO As Short = 1
    Private Const GRDDESCR As Short = 2
    Private Const GRDFLAG As Short = 3
    Private Const GRDPRINT As Short = 4
    Private Const GRDFLAGID As Short = 5
    Private Const GRDNETAS As Short = 6
    Private Const GRDNEWPG As Short = 7
    Private Const GRDSPCFLD As Short = 8
    Private Const GRDREFNO As Short = 9
    Private Const GRDBR As Short = 10
    Private Const GRDLINE As Short = 11
    Private Const GRDRISK As Short = 12
    Private Const GRDCFACT As Short = 13
    Private Const GRDSTDR As Short = 14
    Private Const GRDWODEC As Short = 15
    Private Const GRDWORND As Short = 16
    Private Const GRDRNDEFFECT As Short = 17
    Private Const GRDREFREPNO As Short = 18
    Private Const GRDRNDFORNO1 As Short = 19
    Private Const GRDRNDFORNO2 As Short = 20
    Private Const GRDCRIND As Short = 21
    Private Const GRDDRIND As Short = 22
    Private Const GRDLR As Short = 23
    Private Const GRDFLGVAL As Short = 24

    'Statistic Alm Mapping Form..
    Private Const MAPTITLE As Short = 0
    Private Const MAPAUTO As Short = 1
    Private Const MAPMANUAL As Short = 2
    Private Const MAPFORMULA As Short = 3
    Private Const MAPFRIDAY As Short = 4
    Private Const MAPNDTL As Short = 5
    Private Const MAPGLPL As Short = 6

    'Heading Types.....
    Private Const HDTYPENONE As Short = 0
    Private Const HDTYPESAVING As Short = 1
    Private Const HDTYPECURRENT As Short = 2
    Private Const HDTYPESECURED As Short = 3
    Private Const HDTYPEUNSEC As Short = 4
    Private Const HDTYPEOUTCOL As Short = 5
    Private Const HDTYPEBRWISE As Short = 6
    Private Const HDTYPETOTOFBRWISE As Short = 7
    Private Const HDTYPEFRIDAY As Short = 8
    Private Const HDTYPEMIDDLECOL As Short = 9

    Private Const HOGLPLTABLE As String = "HOGLPL"


    ''' <summary>
    ''' This group starts at 1, unlike the GRD, MAP and HDTYPE groups, which start at 0.
    ''' </summary>
    Private Const STANNX1 As Short = 1
    Private Const STFORM1 As Short = 2
    Private Const STSEC18 As Short = 3
    Private Const RBIFORM9 As Short = 4
    Private Const ZORSTPOS As Short = 5
    Private Const STSEC24 As Short = 6

    Private strVTmpTable As String
    Private strPrnFlag As String
    Private strRepHd As String
    Private strRTitle As String
    Private strRDescr As String
    Private strRepFtr As String


    Protected Const TableName As String = "GLStatisticRep"

    '------------------------------------------------------------------------------
    '   ADD/UPDATE DATA SOURCE
    '------------------------------------------------------------------------------
    '   If the datamode is ADD then the element will be added to the data source.
    '------------------------------------------------------------------------------
    Public Function UpdateData(ByVal DataMode As String, ByVal strNo As Object, ByVal strTitle As Object, ByVal strDescr As Object, ByVal strHeader As Object, ByVal strFooter As Object, ByVal bitAllBranch As Object, ByVal mUserId As String, ByVal strMergeRep As String) As Boolean
        Dim blnRollBack As Boolean = True
        Dim trnsUpdate As OleDbTransaction
        Try
            Dim cmdUpdateData As New OleDbCommand, adptUpdateData As New DataTable

            With cmdUpdateData
                .CommandType = CommandType.Text
                ' Only the exact text "ADD" inserts; any other DataMode value updates the existing
                ' row with the same REPNO.
                If DataMode = "ADD" Then
                    .CommandText = "INSERT INTO STREPORTMST (REPNO,TITLE,DESCR,REPHEADER,REPFOOTER,FORALLBRANCHES,REPMERGE)" & _
                                    " VALUES(?,?,?,?,?,?,?)"
                    .Parameters(0).Value = strNo
                    .Parameters(1).Value = strTitle
                    .Parameters(2).Value = strDescr
                    ' An empty header or footer is stored as database NULL rather than as an empty
                    ' string; the update branch applies the same rule.
                    .Parameters(3).Value = IIf(strHeader = "", System.DBNull.Value, strHeader)
                    .Parameters(4).Value = IIf(strFooter = "", System.DBNull.Value, strFooter)
                    .Parameters(5).Value = bitAllBranch
                    .Parameters(6).Value = strMergeRep
                Else
                    ' OleDb binds ? placeholders by position, so the key strNo goes last here to
                    ' match WHERE REPNO=?, while in the insert it is first.
                    .CommandText = "UPDATE STREPORTMST SET TITLE=?,DESCR=?,REPHEADER=?," & _
                                    "REPFOOTER=?,FORALLBRANCHES=?,REPMERGE=?" & _
                                    " WHERE REPNO=?"
                    .Parameters(0).Value = strTitle
                    .Parameters(1).Value = strDescr
                    .Parameters(2).Value = IIf(strHeader = "", System.DBNull.Value, strHeader)
                    .Parameters(3).Value = IIf(strFooter = "", System.DBNull.Value, strFooter)
                    .Parameters(4).Value = bitAllBranch
                    .Parameters(5).Value = strMergeRep
                    .Parameters(6).Value = strNo
                End If
                ExecuteCommand(cmdUpdateData, False)
            End With
            blnRollBack = False
            ' True is returned only when no exception occurred; any failure is swallowed and
            ' returned as False, so callers must check the result.
            UpdateData = True
        Catch ex As Exception
            If blnRollBack = True Then
                If trnsUpdate IsNot Nothing AndAlso trnsUpdate.Connection IsNot Nothing Then
                    trnsUpdate.Rollback()
                End If
            End If
            UpdateData = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a report together with all its line mappings and account rows, returning True only
    ''' when every step completed without an exception.
    ''' </summary>
    Public Function DeleteRecord(ByVal strNo As Object) As Boolean
        Dim trnsDelete As OleDbTransaction
        Dim blnRollBack As Boolean = True
        Try
            Dim cmdDeleteData As New OleDbCommand
            With cmdDeleteData
                .CommandType = CommandType.Text

                ' Mappings are removed first so no STMAP or STMAPACNO rows remain for a report
                ' number that no longer exists; if that step returns False, the function exits
                ' with its default False and the master row is kept.
                If MapDeleteRecord(strNo) = False Then
                    If blnRollBack = True Then
                        If trnsDelete IsNot Nothing AndAlso trnsDelete.Connection IsNot Nothing Then
                            trnsDelete.Rollback()
                        End If
                    End If
                    Exit Function
                End If
                .CommandText = "DELETE FROM STREPORTMST WHERE REPNO=?"
                .Parameters(0).Value = strNo
                ExecuteCommand(cmdDeleteData, False)
            End With

            If trnsDelete IsNot Nothing Then
                trnsDelete.Commit()
            End If
            blnRollBack = False
            DeleteRecord = True
        Catch ex As Exception
            If blnRollBack = True Then
                If trnsDelete IsNot Nothing AndAlso trnsDelete.Connection IsNot Nothing Then
                    trnsDelete.Rollback()
                End If

            End If

            DeleteRecord = False
        End Try
    End Function

    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, and each single quote is doubled so the
    ''' text can sit inside a quoted SQL literal; for example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

    ''' <summary>
    ''' Inserts or updates one STMAP row for the pair REPNO and ALMNO by building literal SQL, then
    ''' rebuilds the STMAPACNO rows of that pair. Numeric fields pass through Val, so non-numeric
    ''' text becomes 0 and "12.5x" becomes 12.5. Text fields pass through SqlText. IsPrint,
    ''' NewPageBefore, AutoBranchwise and LRSide are concatenated unconverted, so they must already
    ''' be valid numeric SQL text.
    ''' </summary>
    Public Function MapUpdateData(ByVal DataMode As String, ByVal repNo As Object, ByVal ALMNo As Object, ByVal strDescr As Object, ByVal Flag As Object, ByVal strFlagValue As Object, ByVal IsPrint As Object, ByVal strUserID As Object, ByVal NetFigVal As String, ByVal NewPageBefore As Byte, ByVal StrSpcFld As String, ByVal AutoBranchwise As Byte, ByVal RefNo As Object, ByVal strBranchCode As String, ByVal RiskPer As Object, ByVal ConvFct As Object, ByVal StdRatio As Object, ByVal WoDecimal As Object, ByVal WoRnd As Object, ByVal RndEffect As Object, ByVal RefRepNo As Object, ByVal RndForNo1 As Object, ByVal RndForNo2 As Object, ByVal Crind As Object, ByVal Drind As Object, ByVal LRSide As Object, ByVal WorkingDate As Object) As Boolean
        Dim blnRollBack As Boolean = True

        Dim cmdUpdateData As OleDbCommand
        Dim adptUpdateData As DataTable, adptAcMapping As DataTable
        Dim drNew As DataRow, i As Integer, strRec As String
        Dim arrAcNos() As String, arrAcNo() As String, arrTemp() As String
        Dim strSQL As String
        Try
            cmdUpdateData = New OleDbCommand
            adptUpdateData = New DataTable
            adptAcMapping = New DataTable

            ' The insert sets ENTUSERID and ENTRYDT, while the update branch sets MODUSERID and
            ' MODIFYDT instead; both take the date from WorkingDate through GetDateStringForSQL.
            If DataMode = "ADD" Then
                strSQL = "INSERT INTO STMAP" & _
                            "(REPNO" & _
                            ",ALMNO" & _
                            ",ALMDESC" & _
                            ",ALMFLAG" & _
                            ",FLAGVALUE" & _
                            ",ISPRINT" & _
                            ",ENTUSERID" & _
                            ",ENTRYDT" & _
                            ",NETFIGAS" & _
                            ",NEWPAGEBEF" & _
                            ",SPECIALFLD" & _
                            ",AUTOBRWISE" & _
                            ",REFNO" & _
                            ",BRANCHCODE" & _
                            ",RISKPER" & _
                            ",CONVFCT" & _
                            ",STDRATIO" & _
                            ",SHOWWODECIMAL" & _
                            ",SHOWWORND" & _
                            ",RNDEFFECT" & _
                            ",REFREPNO" & _
                            ",CHKRNDFORNO1" & _
                            ",CHKRNDFORNO2" & _
                            ",CRIND" & _
                            ",DRIND" & _
                            ",SHOWLR) VALUES(" & _
                            Val(repNo) & "," & _
                            Val(ALMNo) & ",'" & _
                            SqlText(strDescr) & "', '" & _
                            SqlText(Flag) & "', '" & _
                            SqlText(IIf(strFlagValue = "", System.DBNull.Value, strFlagValue)) & "'," & _
                            IsPrint & " , '" & _
                            SqlText(strUserID) & "'," & _
                            GetDateStringForSQL(WorkingDate, False) & ", '" & _
                            SqlText(NetFigVal) & "', " & _
                            NewPageBefore & ", '" & _
                            SqlText(StrSpcFld) & "', " & _
                            AutoBranchwise & "," & _
                            IIf(RefNo = "", System.DBNull.Value, Val(RefNo)) & ", '" & _
                            SqlText(strBranchCode) & "', " & _
                            Val(RiskPer) & ", " & _
                            Val(ConvFct) & "," & _
                            Val(StdRatio) & "," & _
                            Val(WoDecimal) & ", " & _
                            Val(WoRnd) & ", " & _
                            Val(RndEffect) & ", " & _
                            Val(RefRepNo) & "," & _
                            Val(RndForNo1) & ", " & _
                            Val(RndForNo2) & ", '" & _
                            SqlText(Crind) & "', '" & _
                            SqlText(Drind) & "', " & _
                            LRSide & ")"
            Else
                ' The update matches on both REPNO and ALMNO, so it changes at most the one
                ' mapping line of that report; if no row matches, nothing changes and the method
                ' still continues.
                strSQL = "UPDATE STMAP SET" & _
                            " ALMDESC='" & SqlText(strDescr) & _
                            "',ALMFLAG='" & SqlText(Flag) & _
                            "',FLAGVALUE='" & SqlText(IIf(strFlagValue = "", System.DBNull.Value, strFlagValue)) & _
                            "',ISPRINT=" & IsPrint & _
                            ",MODUSERID='" & SqlText(strUserID) & _
                            "',MODIFYDT=" & GetDateStringForSQL(WorkingDate, False) & _
                            ",NetFigAs='" & SqlText(NetFigVal) & _
                            "',NEWPAGEBEF=" & NewPageBefore & _
                            ",SPECIALFLD='" & SqlText(StrSpcFld) & _
                            "',AUTOBRWISE=" & AutoBranchwise & _
                            ",REFNO=" & Val(RefNo) & _
                            ",BRANCHCODE='" & SqlText(strBranchCode) & _
                            "',RISKPER=" & Val(RiskPer) & _
                            ",CONVFCT=" & Val(ConvFct) & _
                            ",STDRATIO=" & Val(StdRatio) & _
                            ",SHOWWODECIMAL=" & Val(WoDecimal) & _
                            ",SHOWWORND=" & Val(WoRnd) & _
                            ",RNDEFFECT=" & Val(RndEffect) & _
                            ",REFREPNO=" & Val(RefRepNo) & _
                            ",CHKRNDFORNO1=" & Val(RndForNo1) & _
                            ",CHKRNDFORNO2=" & Val(RndForNo2) & _
                            ",CRIND='" & SqlText(Crind) & _
                            "',DRIND='" & SqlText(Drind) & _
                            "',SHOWLR=" & LRSide & _
                            "  WHERE REPNO=" & Val(repNo) & _
                            " AND ALMNO=" & Val(ALMNo)

            End If
            ExecuteQuery(strSQL, True, 180)
            '----------------------------------------------------------------
            '   Update the table according to account no.
            '----------------------------------------------------------------
            strSQL = "DELETE FROM STMAPACNO WHERE REPNO=" & Val(repNo) & " AND ALMNO=" & Val(ALMNo)
            ' The old account rows for this pair are deleted on both add and update, whatever the
            ' flag, so a mapping whose flag is no longer 1 keeps no stale account rows.
            ExecuteQuery(strSQL, True, 180)
            ' With flag 1, strFlagValue holds account entries. Only the text before the first "|"
            ' is used; it is split on ";" into entries, and each entry is split on ":". For
            ' example, "1001:50:C;1002:100:D|x" yields two rows, and "|x" is ignored.
            If Flag = 1 Then
                arrAcNos = Split(strFlagValue, "|")
                If UBound(arrAcNos) >= 0 Then
                    arrAcNo = Split(arrAcNos(0), ";")
                    With adptAcMapping
                        ' The condition 1=2 never matches, so this loads only the STMAPACNO column
                        ' layout into an empty table that new rows can be added to.
                        OpenDataTable(dbHelper.GetSelectQuery("STMAPACNO") & " WHERE 1=2", adptAcMapping, "STMAPACNO", True)

                        For i = 0 To UBound(arrAcNo)
                            arrTemp = Split(arrAcNo(i), ":")
                            ' An entry is kept only when it has exactly three parts, which fill
                            ' AcNos, aCPERCN and BALCRDR in that order; "1003:50" or "1003:50:C:9"
                            ' is silently skipped.
                            If UBound(arrTemp) = 2 Then

                                drNew = .NewRow
                                drNew("repNo") = repNo
                                drNew("ALMNo") = ALMNo
                                drNew("AcNos") = arrTemp(0)
                                drNew("aCPERCN") = arrTemp(1)
                                drNew("BALCRDR") = arrTemp(2)
                                .Rows.Add(drNew)

                            End If
                        Next
                        ' Rows are only added locally until this call writes them back; if an
                        ' exception occurs first, STMAP and the earlier delete have already run
                        ' and are not undone here.
                        UpdateDataTable(adptAcMapping)
                    End With

                End If
            End If

            blnRollBack = False
            MapUpdateData = True
        Catch ex As Exception
            MapUpdateData = False
        End Try
    End Function
    ''' <summary>
    ''' Deletes the mapping lines of a report from STMAP and then their account rows from STMAPACNO,
    ''' covering all lines of the report or just one line. It returns False on any exception, and
    ''' when that happens the STMAP delete may already have run.
    ''' </summary>
    Public Function MapDeleteRecord(ByVal strRepNo As Object, Optional ByVal strALMNo As Object = Nothing, Optional ByRef cnObj As Object = Nothing) As Boolean
        Dim blnRollBack As Boolean = True

        Dim strSQL As String
        Try
            ' A missing or empty strALMNo widens the delete to every line of the report, which is
            ' how DeleteRecord clears a whole report; a value limits it to that one ALMNO.
            If IsNothing(strALMNo) Or strALMNo = "" Then
                strSQL = "DELETE FROM STMAP" & _
                " WHERE REPNO=" & Val(strRepNo)
            Else
                strSQL = "DELETE FROM STMAP" & _
                 " WHERE REPNO=" & Val(strRepNo) & " AND ALMNO=" & Val(strALMNo)
            End If
            ExecuteQuery(strSQL, True, 180)

            If IsNothing(strALMNo) Or strALMNo = "" Then
                strSQL = "DELETE FROM STMAPACNO" & _
                " WHERE REPNO=" & Val(strRepNo)
            Else
                strSQL = "DELETE FROM STMAPACNO" & _
                 " WHERE REPNO=" & Val(strRepNo) & " AND ALMNO=" & Val(strALMNo)
            End If
            ' This repeats the same scope choice as the STMAP delete, so the account rows removed
            ' always belong to the lines removed just before.
            ExecuteQuery(strSQL, True, 180)

            blnRollBack = False
            MapDeleteRecord = True
        Catch Excep As Exception
            MapDeleteRecord = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the DBType value into a local variable and keeps nothing from it.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        Dim i As Integer
        i = DBType
    End Sub

    ''' <summary>
    ''' The base constructor runs before the class initialization routine, so the initialization can
    ''' read DBType from DataCommon.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
