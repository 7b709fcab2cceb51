' Reads and saves rows of the OLTASTrn table and builds a Crystal report of government-head
' transactions from it. GetRecord and GetRecordByDailyAuto build a select from the table's field
' list unless the caller passes a query of its own, then hand it to OpenDataTable.
' InsertUpdateRecord gives newly added rows consecutive challan numbers starting from
' GetNextChallano. On Oracle it also draws each new row's Auto from a sequence before passing the
' table to UpdateDataTable. GetGovtHORs joins these rows to head, subhead and either the daily or
' monthly transaction table, binds the result to a report, and reports through blndata whether
' anything was produced.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums
Imports VstlCKBarcode128


Public Class dOLTASTrn
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dOLTASTrn"

    Protected Const TableName As String = "OLTASTrn"

    ''' <summary>
    ''' A non-blank sQuery replaces the built query entirely, so pAuto is then ignored; dt is passed
    ''' on to OpenDataTable as given.
    ''' </summary>
    Public Function GetRecord(ByRef pAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try

            Dim lQuery As String
            If sQuery.Trim = "" Then
                lQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OLTASTrn where Auto = " & pAuto
            Else
                lQuery = sQuery
            End If

            Return OpenDataTable(lQuery, dt, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim pChallanno As Integer
            ' The first challan number is read once per call, and added rows then take consecutive
            ' values: with a stored maximum of 40, three added rows get 41, 42 and 43.
            pChallanno = Me.GetNextChallano()

            Dim pDR As DataRow

            For Each pDR In dt.Rows

                ' Only rows in the Added state are numbered; modified and deleted rows keep the
                ' ChallanNo they already hold.
                If pDR.RowState = DataRowState.Added Then
                    pDR.Item("ChallanNo") = pChallanno
                    pChallanno = pChallanno + 1


                End If

                ' On Oracle the key Auto comes from SEQ_OLTASTRN, one value per added row; on
                ' other database types Auto is left as the row carries it.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle AndAlso pDR.RowState = DataRowState.Added Then
                    pDR.Item("Auto") = GetNextSequenceValue("SEQ_OLTASTRN")
                End If
            Next

            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Same override rule as GetRecord, but the built query filters on DailyAuto, which GetGovtHORs
    ''' joins to the transaction table's Auto.
    ''' </summary>
    Public Function GetRecordByDailyAuto(ByRef pDailyAuto As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try

            Dim lQuery As String
            If sQuery.Trim = "" Then
                lQuery = "Select " & dbHelper.GetFieldNames(TableName) & " from OLTASTrn where DailyAuto = " & pDailyAuto
            Else
                lQuery = sQuery
            End If

            Return OpenDataTable(lQuery, dt, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDailyAuto", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns one more than the highest stored ChallanNo; GetIsNullForSQL supplies the
    ''' null-substitution function for the current database, so an empty table gives 0 + 1 = 1.
    ''' </summary>
    Private Function GetNextChallano() As Integer
        Dim pTable As New DataTable
        Dim lNewChallanno As Integer
        Try
            pTable = OpenDataTable("select " & GetIsNullForSQL() & "(max(ChallanNo),0)+ 1 as NewValue from OLTASTrn", pTable, TableName)
            If Not pTable Is Nothing Then
                If pTable.Rows.Count > 0 Then
                    ' A DBNull value falls back to 1; if no row comes back at all, lNewChallanno
                    ' keeps its default of 0.
                    lNewChallanno = IIf(IsDBNull(pTable.Rows(0).Item("NewValue")), 1, pTable.Rows(0).Item("NewValue"))
                End If
            End If
            pTable = Nothing
            Return lNewChallanno

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextChallano", gModuleName)
        End Try
    End Function

    Public Function GetGovtHORs(ByRef blndata As Boolean, ByVal pGovtHead As Short, ByVal pTrnDate As Date, ByVal pBranchCode As Short, ByVal pIsWorkingDate As Boolean, workingdate As Date, userid As String, terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim pTable As New DataTable
        Dim lQuery, lTrnTable As String
        Dim pReport As New clsCallReport
        Try

            ' pIsWorkingDate picks the source table, DailyTransactions when True and
            ' MonthlyTransactions otherwise, both aliased c so the rest of the query is shared.
            If pIsWorkingDate = True Then
                lTrnTable = "DailyTransactions c "
            Else
                lTrnTable = "MonthlyTransactions c "
            End If

            ' Cash, Clearing and Transfer carry the amount only when c.type is 1, 2 or 3
            ' respectively and 0 otherwise, so a type 2 row of 500 shows 0, 500, 0. Rows are
            ' limited to the given head, transaction date and branch, to authorised rows, and to a
            ' status that is null or 0.
            lQuery = "select c.currencycode,b.code,b.discription, a.AssessesName, e.Code as subHeadCode, e.Descr as SubHeadDescr," & _
                    " case when c.type=1 then c.Amount else 0 end Cash, case when c.Type=2 then c.Amount else 0 end Clearing," & _
                    " case when c.type=3 then c.Amount else 0 end Transfer" & _
                    " from OltasTrn a,GovernmentHead b, governmentsubhead e, " & lTrnTable & _
                    "Where a.GovtHead = b.code and b.code = e.HeadCode And a.DailyAuto = c.Auto and a.GovtHead=" & pGovtHead & " and a.trndate='" & GetDateStringForSQL(pTrnDate) & "'" & _
                    " and authorised=1 and " & GetIsNullForSQL() & "(status,0)=0 and c.branchcode = " & pBranchCode

            pTable = OpenDataTable(lQuery, TableName)
            ' An empty result sets blndata to False and returns Nothing before any report is
            ' loaded.
            If pTable.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' If the report cannot be loaded, the caller gets the same False and Nothing as for no
            ' data.
            If pReport.GetReport(10055) Then
                pReport.m_Report.Database.Tables(0).SetDataSource(pTable)

                With pReport.m_Report.ReportDefinition
                    ' The title shows workingdate rather than pTrnDate; the footer shows today's
                    ' system date and the header the user id and terminal id joined by '/'.
                    DirectCast(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtRptTitle"), TextObject).Text = "Government Head Transaction Register As On Date : " & workingdate
                    DirectCast(.Areas.Item("PageFooterArea1").Sections(0).ReportObjects.Item("txtSystemDate"), TextObject).Text = "System Date " & Now.Date
                    DirectCast(.Areas.Item("PageHeaderArea1").Sections(0).ReportObjects.Item("txtUserId"), TextObject).Text = "User Id " & userid & "/" & terminalid

                End With
            Else
                blndata = False
                Return Nothing
            End If

            blndata = True
            Return pReport.m_Report
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGovtHORs", gModuleName)
        Finally
            ' This cleanup runs on every exit path, including the normal return after the report
            ' has been bound.
            If Not pTable Is Nothing Then
                pTable.Clear()
                pTable.Dispose()
                pTable = Nothing
            End If
            pReport = Nothing
        End Try
    End Function

End Class
