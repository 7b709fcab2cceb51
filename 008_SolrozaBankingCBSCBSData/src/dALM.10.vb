' Builds a bills purchase/discount report as a grid of summed amounts and record counts, and
' returns it as a Crystal Reports document. GetBillsALM copies outstanding bills from the occ and
' obc tables into a per-terminal work table and creates a second per-terminal result table. It
' then queries the work table once for each row/column condition pair and binds the filled result
' table to report 10043. The temp-table helpers look a name up in the Oracle tab catalog or in
' sysobjects and drop the table when it exists, so each create starts from a clean name. The row,
' column and period arrays and the condition and heading arrays are shared state of the class;
' FillRowArray and FillColArray split pipe-delimited input into the first twelve slots of them.
Imports VB = Microsoft.VisualBasic
Imports System.Transactions
Imports System.Data
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Functions


Partial Public Class dALM
    Inherits DataCommon

#Region "Declarations"

#End Region

#Region " Fund Flow "

    ''' <summary>
    ''' Fills the row axis for a report type from the one input that type takes its rows from: types
    ''' 1 and 2 use varIntRate, 3 and 4 use varAmount, and 5 and 6 use varPeriod. Each input must
    ''' hold at least twelve pipe-separated items, because slots 0 to 11 are read unconditionally.
    ''' Any other type leaves the arrays untouched.
    ''' </summary>
    Private Sub FillRowArray(ByVal intRepType As Short, Optional ByRef varIntRate As Object = Nothing, Optional ByRef varAmount As Object = Nothing, Optional ByRef varPeriod As Object = Nothing)
        Try
            Dim i As Short
            Dim varPeriodSplit As Object
            Dim varUPeriodSplit As Object

            Select Case intRepType
                Case 1, 2
                    varPeriodSplit = Split(varIntRate, "|")
                    For i = 0 To 11
                        ArrRow(i) = varPeriodSplit(i)
                    Next i
                Case 3, 4
                    varPeriodSplit = Split(varAmount, "|")
                    For i = 0 To 11
                        ArrRow(i) = varPeriodSplit(i)
                    Next i
                Case 5, 6
                    varPeriodSplit = Split(varPeriod, "|")
                    For i = 0 To 11
                        ' Each period item is a caret pair: an item such as "A^B" puts A in
                        ' ArrRow(i) and B in ArrPeriod(i). An item without a caret makes index 1
                        ' fail.
                        varUPeriodSplit = Split(varPeriodSplit(i), "^")
                        ArrRow(i) = varUPeriodSplit(0)
                        ArrPeriod(i) = varUPeriodSplit(1)
                    Next i
            End Select

        Catch ex As Exception
            ' Any failure, such as too few items or a missing caret, is wrapped by LANVOVEXError
            ' with the module name and rethrown.
            Throw LANVOVEXError(ex, "FillRowArray", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Column-axis counterpart of FillRowArray. For types 1 to 6 it picks a source other than the
    ''' row source: 1 gives rate rows against period columns, 2 rates against amounts, 3 amounts
    ''' against periods, 4 amounts against rates, 5 periods against rates, and 6 periods against
    ''' amounts. Type 7 has a mapping only here. The same twelve-item requirement applies.
    ''' </summary>
    Private Sub FillColArray(ByVal intRepType As Short, Optional ByRef varIntRate As Object = Nothing, Optional ByRef varAmount As Object = Nothing, Optional ByRef varPeriod As Object = Nothing)
        Try
            Dim i As Short
            Dim varPeriodSplit As Object
            Dim varUPeriodSplit As Object
            Select Case intRepType
                Case 1, 3, 7
                    varPeriodSplit = Split(varPeriod, "|")
                    For i = 0 To 11
                        ' ArrPeriod is written by whichever method handles the period axis: the
                        ' row method for types 5 and 6, and this method for types 1, 3 and 7.
                        varUPeriodSplit = Split(varPeriodSplit(i), "^")
                        ArrCol(i) = varUPeriodSplit(0)
                        ArrPeriod(i) = varUPeriodSplit(1)
                    Next i
                Case 2, 6
                    varPeriodSplit = Split(varAmount, "|")
                    For i = 0 To 11
                        ArrCol(i) = varPeriodSplit(i)
                    Next i
                Case 4, 5
                    varPeriodSplit = Split(varIntRate, "|")
                    For i = 0 To 11
                        ArrCol(i) = varPeriodSplit(i)
                    Next i

            End Select
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRowArray", gModuleName, True)
        End Try
    End Sub
#End Region

#Region " Create and Delete Temp Table "
    ''' <summary>
    ''' Recreates a table in three steps: look the name up in the catalog of the current database
    ''' type, drop the table if a row comes back, then run the caller's complete CREATE statement.
    ''' This method neither builds nor checks strSQLString.
    ''' </summary>
    Private Sub CreateDummyTableBySQLString(ByRef strTableName As String, ByRef strSQLString As String)
        Dim dtbTemp As DataTable
        Dim strSelect As String
        dtbTemp = New DataTable
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Both sides of the Oracle comparison are upper-cased; the sysobjects branch
                ' compares the name exactly as given.
                strSelect = "select * from tab where UPPER(Tname) = '" & strTableName.ToUpper & "' and UPPER(TabType) = 'TABLE' "
            Else
                strSelect = "select * from sysobjects where name = '" & strTableName & "'"
            End If
            dtbTemp = OpenDataTable(strSelect, dtbTemp, TableName, True)
            If dtbTemp.Rows.Count <> 0 Then
                strSelect = "drop table " & strTableName
                ExecuteQuery(strSelect, True, 180)
            End If
            ExecuteQuery(strSQLString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateDummyTableBySQlString", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the named table only when the catalog lookup finds it, so calling it for a table that
    ''' was never created does nothing. GetBillsALM calls it before creating its work table and
    ''' again during cleanup.
    ''' </summary>
    Private Sub DelTmpTable(ByRef strTableName As String)
        Dim dtbTemp As DataTable
        Dim strSQLStr As String
        dtbTemp = New DataTable
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Guards ToUpper, which would throw on a Nothing name; concatenation in the
                ' non-Oracle branch does not throw on Nothing.
                If Not strTableName Is Nothing Then
                    strSQLStr = "select * from tab where UPPER(tname) = '" & strTableName.ToUpper & "' and UPPER(TabType) = 'TABLE' "
                Else
                    strSQLStr = "select * from tab where UPPER(tname) = '' and UPPER(TabType) = 'TABLE' "
                End If
            Else
                strSQLStr = "select * from sysobjects where name  = '" & strTableName & "'"
            End If
            dtbTemp = OpenDataTable(strSQLStr, TableName, True)
            If dtbTemp.Rows.Count <> 0 Then
                strSQLStr = "drop table " & strTableName
                ExecuteQuery(strSQLStr, True, 180)
            End If
            dtbTemp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DelTmpTable", gModuleName, True)
        End Try
    End Sub

#End Region

#Region "Bill Purchase/Discounted Report"

    ''' <summary>
    ''' On success, returns the filled report and sets blndata True. Returns Nothing with blndata
    ''' False when the result table ends up empty or report 10043 cannot be loaded. When the bills
    ''' query finds nothing, it sets only strError and returns Nothing without touching blndata.
    ''' </summary>
    Public Function GetBillsALM(ByRef blndata As Boolean, ByVal intOptOverDue As Short, ByVal intOptInd As Short, ByVal varRowHead As Object, _
                               ByRef varColHead As Object, ByVal intTerminalId As Short, ByVal WorkingDate As Date, ByVal userid As String) As ReportDocument

        Dim strCol, strTableName, strPrimaryTable, strRepTableName, strCreate, strSelect As String
        Dim blnExecute As Boolean
        Dim dtrTemp, dtrAlm As DataRow
        Dim dtbPay As New DataTable
        Dim dtbTemp As New DataTable
        Dim dtbALM As New DataTable
        Dim intRow, intCol, i As Short
        Dim calLReport As clsCallReport
        Dim rptDate As String
        Dim fromDate As String
        Dim lastBranchDate As String
        Dim fromFinYear As String
        Dim rsType As Integer


        Dim strSQLString, A_Date, tmpDate, tmpTime, strFY, Rtemp As String
        Dim lngStartTime, lngEndTime As Long
        Dim i_Date, c_Date As Date

        Dim arrHold() As Object
        Dim arrTmpHold() As Object
        Dim arrDate() As Object
        Dim SearchString As String
        Dim SearchString2 As String
        Dim SearchString3 As String
        Dim searchString4 As String
        Dim intHoldCount As Integer
        Dim MOD_DATE As String
        ' Initialised before the Try so the Finally block can test them even if an exception is
        ' raised before the names are built.
        strPrimaryTable = ""
        strTableName = ""


        calLReport = New clsCallReport
        Try
            Dim varTemp, varTempLen As Object
            strSelect = ""
            strTableName = ""


            ' Copies items 0 to UBound-1, so the final item is skipped. For example, "A|B|C|"
            ' splits into four items with UBound 3, fills ArrRow(0) to ArrRow(2) and drops the
            ' empty tail after the trailing pipe.
            varTemp = Split(varRowHead, "|")
            For intRow = 0 To UBound(varTemp) - 1
                ArrRow(intRow) = varTemp(intRow)
            Next intRow
            varTempLen = Split(varColHead, "|")
            For intCol = 0 To UBound(varTempLen) - 1
                ArrCol(intCol) = varTempLen(intCol)
            Next intCol
            ' Name of the work-table column that the grid cells sum. It is passed to
            ' BillsALMColHead and spliced into each aggregate query.
            strCol = "PurDiscAmt"


            ' Must run before the fill loops below, which read RowCondition, ColCondition, RowHead
            ' and ColHead.
            BillsALMRowHead()
            BillsALMColHead(strCol)

            'Oracle Compatibility
            strPrimaryTable = "TmpBillTab" & Trim(Str(intTerminalId))
            ' The name is per terminal: terminal 7 gives TmpBillTab7, because Trim removes the
            ' leading space Str adds for the sign. Sessions on different terminals therefore use
            ' separate work tables, and any leftover table from an earlier run is dropped first.
            Call DelTmpTable(strPrimaryTable)
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' The work table unions two bill sources into one shape. occ supplies open,
                ' purchased rows whose due date is PurchaseDate plus Days. obc supplies open rows
                ' with both flags set, whose PurDiscAmt is the purchase amount when ispurchased is
                ' 1, otherwise the discount amount when isdiscounted is 1, otherwise 0. Oracle
                ' uses CREATE TABLE AS with decode.
                strSelect = " create table " & strPrimaryTable & " as" & _
                                " Select b.CallingCode as CharCode,a.Type,a.occno as o_number,a.Year,occamount as Amount, " & _
                                " a.purchaseamount as PurDiscAmt,a.PurchaseDate+a.Days as DueDate, a.Rate as InterestRate " & _
                                " from occ a, billsControl b where a.type = b.code and a.Received = 0 and a.Realised = 0 " & _
                                " and ispurchased <> 0 " & _
                                " Union All " & _
                                " select b.CallingCode as CharCode,a.Type,a.obcno as o_number,a.Year, a.BillAmount as Amount, " & _
                                " decode(a.ispurchased ,1 ,a.PurchaseAmount  " & _
                                " ,decode(a.isdiscounted ,1 ,a.discountamount,0)) as PurDiscAmt , " & _
                                " a.DueDate As DueDate, a.InterestRate As InterestRate from obc a,billsControl b " & _
                                " Where a.Type = b.Code And a.isReceived = 0 And a.isRealised = 0 And a.ispurchased <> 0 " & _
                                " and a.isdiscounted <> 0 order by type,o_number "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' SQL Server builds the same union with SELECT INTO and a CASE expression in place
                ' of decode.
                strSelect = " Select b.CallingCode as CharCode,a.Type,a.occno as o_Number,a.Year,occamount as Amount, " & _
                              " a.purchaseamount as PurDiscAmt,a.PurchaseDate+a.Days as DueDate, a.Rate as InterestRate " & _
                              " into " & strPrimaryTable & " from occ a, billsControl b where a.type = b.code and a.Received = 0 and a.Realised = 0 " & _
                              " and ispurchased <> 0 " & _
                              " Union All " & _
                              " select b.CallingCode as CharCode,a.Type,a.obcno as o_Number,a.Year, a.BillAmount as Amount, " & _
                              " PurDiscAmt = case when a.ispurchased = 1 then a.PurchaseAmount " & _
                              " when a.isdiscounted = 1 then a.discountamount else 0 end, " & _
                              " a.DueDate As DueDate, a.InterestRate As InterestRate from obc a,billsControl b " & _
                              " Where a.Type = b.Code And a.isReceived = 0 And a.isRealised = 0 And a.ispurchased <> 0 " & _
                              " and a.isdiscounted <> 0 order by type,o_Number "
            ElseIf DBType = Enums.EnumClass.DataBaseTypeEnum.OLEDB Then
                ' OLEDB uses the same statement text as SQL Server.
                strSelect = " Select b.CallingCode as CharCode,a.Type,a.occno as o_Number,a.Year,occamount as Amount, " & _
                              " a.purchaseamount as PurDiscAmt,a.PurchaseDate+a.Days as DueDate, a.Rate as InterestRate " & _
                              " into " & strPrimaryTable & " from occ a, billsControl b where a.type = b.code and a.Received = 0 and a.Realised = 0 " & _
                              " and ispurchased <> 0 " & _
                              " Union All " & _
                              " select b.CallingCode as CharCode,a.Type,a.obcno as o_Number,a.Year, a.BillAmount as Amount, " & _
                              " PurDiscAmt = case when a.ispurchased = 1 then a.PurchaseAmount " & _
                              " when a.isdiscounted = 1 then a.discountamount else 0 end, " & _
                              " a.DueDate As DueDate, a.InterestRate As InterestRate from obc a,billsControl b " & _
                              " Where a.Type = b.Code And a.isReceived = 0 And a.isRealised = 0 And a.ispurchased <> 0 " & _
                              " and a.isdiscounted <> 0 order by type,o_Number "
            End If
            ' Runs the create statement through OpenDataTable. Its result is replaced at once by
            ' reading the new work table back.
            dtbPay = OpenDataTable(strSelect, TableName, True)
            strSelect = " select * from " & strPrimaryTable
            dtbPay = OpenDataTable(strSelect, TableName, True)
            ' An empty work table ends the report here: strError is set and control falls through
            ' to FuncExit, so the function returns Nothing.
            If dtbPay.Rows.Count <= 0 Then
                strError = " No Record Found "
            Else
                ' Result table, also per terminal, for example ALMBills7.
                strTableName = "ALMBills" & Trim(Str(intTerminalId))
                If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                    ' intOptInd 1 selects the grid layout: amounts Col0 to Col12 at ordinals 0 to
                    ' 12, then RowHead, Scheme, AccountName and RepIndex at 13 to 16, then counts
                    ' Sum0 to Sum12 from ordinal 17. The fill loop writes cells by ordinal, so
                    ' this column order must stay fixed. Any other value selects a per-account
                    ' detail layout.
                    If intOptInd = 1 Then
                        strCreate = "CREATE TABLE " & strTableName & "( " & _
                                    " Col0 number(17,2)  Default 0, " & _
                                    " Col1 number(17,2)  Default 0, " & _
                                    " Col2 number(17,2)  Default 0, " & _
                                    " Col3 number(17,2)  Default 0, " & _
                                    " Col4 number(17,2)  Default 0, " & _
                                    "  Col5 number(17,2)  Default 0, " & _
                                    " Col6 number(17,2)  Default 0, " & _
                                    " Col7 number(17,2)  Default 0, " & _
                                    " Col8 number(17,2)  Default 0, " & _
                                    " Col9 number(17,2)  Default 0, " & _
                                    "  Col10 number(17,2)  Default 0, " & _
                                    " Col11 number(17,2)  Default 0, " & _
                                    " Col12 number(17,2)  Default 0, " & _
                                    "  " & _
                                    " RowHead varchar2(50), " & _
                                    " Scheme number(5) , " & _
                                    " AccountName varchar2(30) , " & _
                                    " RepIndex number(5) , " & _
                                    "  " & _
                                    " Sum0 number(5)  Default 0, " & _
                                    " Sum1 number(5)  Default 0, " & _
                                    " Sum2 number(5)  Default 0, " & _
                                    " Sum3 number(5)  Default 0, " & _
                                    " Sum4 number(5)  Default 0, " & _
                                    "  Sum5 number(5)  Default 0, " & _
                                    " Sum6 number(5)  Default 0, " & _
                                    " Sum7 number(5)  Default 0, " & _
                                    " Sum8 number(5)  Default 0, " & _
                                    " Sum9 number(5)  Default 0, " & _
                                    "  Sum10 number(5)  Default 0, " & _
                                    " Sum11 number(5)  Default 0, " & _
                                    " Sum12 number(5)  Default 0 )"
                    Else
                        strCreate = "CREATE TABLE " & strTableName & "( RowHead varchar2(50), ColHead varchar2(50), " & _
                                    " Scheme number(5) , " & _
                                    " AccountName varchar2(30) , " & _
                                    " RepIndex number(5) ,  " & _
                                    " Acn varchar2(15)," & _
                                    " AlphaCode varchar2(5), " & _
                                    " DepNo number(5) , " & _
                                    " DepDate date , " & _
                                    " DepAmount number(17,2) , " & _
                                    " MatDate date , " & _
                                    " MatAmount number(17,2) , " & _
                                    " Balance number(17,2))"
                    End If
                    'Oracle Compatibility
                ElseIf intOptInd = 1 Then
                    ' Non-Oracle grid layout, with the same ordinals expressed in bracketed SQL
                    ' Server types.
                    strCreate = "CREATE TABLE " & strTableName & "( " & _
                                "[Col0] [Money] Default 0, " & _
                                "[Col1] [Money] Default 0, " & _
                                "[Col2] [Money] Default 0, " & _
                                "[Col3] [Money] Default 0, " & _
                                "[Col4] [Money] Default 0, " & _
                                " [Col5] [Money] Default 0, " & _
                                "[Col6] [Money] Default 0, " & _
                                "[Col7] [Money] Default 0, " & _
                                "[Col8] [Money] Default 0, " & _
                                "[Col9] [Money] Default 0, " & _
                                " [Col10] [Money] Default 0, " & _
                                "[Col11] [Money] Default 0, " & _
                                "[Col12] [Money] Default 0,   " & _
                                "[RowHead] [varchar] (50), " & _
                                "[Scheme] [smallint], " & _
                                "[AccountName] [varchar] (30) , " & _
                                "[RepIndex] [smallint],   " & _
                                "[Sum0] [smallint] Default 0, " & _
                                "[Sum1] [smallint] Default 0, " & _
                                "[Sum2] [smallint] Default 0, " & _
                                "[Sum3] [smallint] Default 0, " & _
                                "[Sum4] [smallint] Default 0, " & _
                                " [Sum5] [smallint] Default 0, " & _
                                "[Sum6] [smallint] Default 0, " & _
                                "[Sum7] [smallint] Default 0, " & _
                                "[Sum8] [smallint] Default 0, " & _
                                "[Sum9] [smallint] Default 0,  " & _
                                "[Sum10] [smallint] Default 0, " & _
                                "[Sum11] [smallint] Default 0, " & _
                                "[Sum12] [smallint] Default 0 )"
                Else
                    ' Non-Oracle detail layout, matching the Oracle detail columns.
                    strCreate = "CREATE TABLE " & strTableName & "(" & _
                              "[RowHead] [varchar] (50)," & _
                              "[ColHead] [varchar] (50), " & _
                              "[Scheme] [smallint], " & _
                              "[AccountName] [varchar] (30) , " & _
                              "[RepIndex] [smallint],  " & _
                              "[Acn] [varchar] (15)," & _
                              "[AlphaCode] [varchar] (5), " & _
                              "[DepNo] [smallint], " & _
                              "[DepDate] [DateTime], " & _
                              "[DepAmount] [Money], " & _
                              "[MatDate] [DateTime], " & _
                              "[MatAmount] [Money], " & _
                              "[Balance] [Money]" & _
                              ")"
                End If


                ' Drops any leftover result table for this terminal and creates it fresh from
                ' strCreate.
                Call CreateDummyTableBySQLString(strTableName, strCreate)

                strSelect = " select * from " & strTableName
                ' Reads the new, empty table to get a DataTable carrying its schema. The loop
                ' below adds rows to it and passes it to UpdateDataTable.
                dtbALM = OpenDataTable(strSelect, dtbALM, TableName, True)

                ' Up to 13 rows by 13 columns. Each loop stops at the first blank condition, so
                ' conditions must be contiguous from index 0; a blank RowCondition(0) yields no
                ' rows at all.
                For intRow = 0 To 12
                    If Trim(RowCondition(intRow)) = "" Then Exit For
                    With dtbALM
                        dtrAlm = dtbALM.NewRow
                        ' Reset for each row; it decides whether the row is added once its columns
                        ' are done.
                        blnExecute = False
                        For intCol = 0 To 12
                            If Trim(ColCondition(intCol)) = "" Then Exit For

                            If intOptInd = 1 Then
                                ' For row condition R and column condition C this selects the
                                ' null-guarded sum of PurDiscAmt as DepAmt and count(*) as TotRec
                                ' from the work table where R and C. GetIsNullForSQL supplies the
                                ' null function for the database type. An aggregate without GROUP
                                ' BY returns one row even when nothing matches, and the null
                                ' wrapper turns an empty sum into 0.
                                strCreate = "Select " & GetIsNullForSQL() & "(sum(" & strCol & "),0) as DepAmt," & GetIsNullForSQL() & "(count(*),0) as TotRec from " & strPrimaryTable & " Where " & RowCondition(intRow) & " and " & ColCondition(intCol)

                            End If


                            dtbTemp = OpenDataTable(strCreate, TableName, True)
                            If dtbTemp.Rows.Count > 0 Then
                                blnExecute = True

                                If intOptInd = 1 Then
                                    dtrAlm("RowHead") = RowHead(intRow)
                                    dtrAlm("RepIndex") = intRow
                                    ' dtrAlm(intCol) addresses ColN and dtrAlm(17 + intCol)
                                    ' addresses SumN by ordinal. For intCol 3 these are Col3 at
                                    ' ordinal 3 and Sum3 at ordinal 20. Null results are stored as
                                    ' 0.
                                    dtrAlm(intCol) = IIf(IsDBNull(dtbTemp.Rows(0)("depamt")), 0, dtbTemp.Rows(0)("depamt"))
                                    dtrAlm(17 + intCol) = IIf(IsDBNull(dtbTemp.Rows(0)("totrec")), 0, dtbTemp.Rows(0)("totrec"))
                                Else

                                    ' Detail layout: fields from the returned rows are copied into
                                    ' dtrAlm, with SerialNumber mapped to DepNo and the deposit
                                    ' fields mapped to their shorter column names.
                                    For Each dtrTemp In dtbTemp.Rows

                                        dtrAlm("RowHead") = RowHead(intRow)
                                        dtrAlm("ColHead") = ColHead(intCol)
                                        dtrAlm("Scheme") = dtrTemp("Scheme")
                                        dtrAlm("AccountName") = dtrTemp("AccountName")
                                        dtrAlm("AlphaCode") = dtrTemp("AlphaCode")
                                        dtrAlm("RepIndex") = intRow
                                        dtrAlm("acn") = dtrTemp("acn")
                                        dtrAlm("DepNo") = dtrTemp("SerialNumber")
                                        dtrAlm("depdate") = dtrTemp("depositdate")
                                        dtrAlm("DepAmount") = dtrTemp("DepositAmount")
                                        dtrAlm("MatDate") = dtrTemp("maturitydate")
                                        dtrAlm("MatAmount") = dtrTemp("MaturityAmount")
                                        dtrAlm("Balance") = dtrTemp("Balance")
                                        blnExecute = False
                                    Next dtrTemp
                                End If
                            Else
                                ' No row came back: in the grid layout the cell and its count are
                                ' set to 0 and the row is still kept, so the row appears in the
                                ' report.
                                If intOptInd = 1 Then
                                    dtrAlm("RowHead") = RowHead(intRow)
                                    dtrAlm("RepIndex") = intRow
                                    dtrAlm(intCol) = 0
                                    dtrAlm(17 + intCol) = 0
                                    blnExecute = True
                                Else
                                    blnExecute = False
                                End If
                            End If
                        Next intCol
                        ' The row is added once all its columns are set. If UpdateDataTable
                        ' returns False, control jumps to FuncExit, which drops both temp tables,
                        ' and the function returns Nothing.
                        If blnExecute = True Then
                            .Rows.Add(dtrAlm)
                            If Not UpdateDataTable(dtbALM) Then GoTo FuncExit
                        End If
                    End With
                Next intRow
                ' No grid rows at all means there is nothing to print.
                If dtbALM.Rows.Count <= 0 Then
                    blndata = False
                    GetBillsALM = Nothing : Exit Function
                Else
                    ' Report 10043 is bound to the in-memory dtbALM. Its header text objects
                    ' Title0 to Title12 take ColHead(0) to ColHead(12), so ColHead must allow
                    ' index 12 even when fewer columns were filled.
                    If calLReport.GetReport(10043, Enums.EnumClass.RptFileTypeEnum.RPT, True) Then
                        calLReport.m_Report.Database.Tables(0).SetDataSource(dtbALM)
                        'Col Heading
                        With calLReport.m_Report
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title0"), TextObject).Text = ColHead(0)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title1"), TextObject).Text = ColHead(1)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title2"), TextObject).Text = ColHead(2)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title3"), TextObject).Text = ColHead(3)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title4"), TextObject).Text = ColHead(4)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title5"), TextObject).Text = ColHead(5)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title6"), TextObject).Text = ColHead(6)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title7"), TextObject).Text = ColHead(7)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title8"), TextObject).Text = ColHead(8)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title9"), TextObject).Text = ColHead(9)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title10"), TextObject).Text = ColHead(10)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title11"), TextObject).Text = ColHead(11)
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Title12"), TextObject).Text = ColHead(12)

                            ' Fixed axis captions: columns are labelled as amounts and rows as
                            ' rates, and Text10 is blanked.
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("HorTitle"), TextObject).Text = "Amounts -->"
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("VerTitle"), TextObject).Text = "Rates"
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text10"), TextObject).Text = ""

                            ' Header captions showing the user and terminal, and the report title
                            ' with the working date.
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text15"), TextObject).Text = "User ID :" & userid & "/" & intTerminalId
                            CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16"), TextObject).Text = "Bills Purchase/Discount : Rate/Period wise break-up on Due Date on " & WorkingDate

                        End With
                    Else
                        ' The report template could not be loaded, so no report is returned.
                        blndata = False
                        GetBillsALM = Nothing : Exit Function
                    End If
                    blndata = True
                    GetBillsALM = calLReport.m_Report

                    ' Exit Function inside the Try skips FuncExit, but the Finally block still
                    ' runs and drops both temp tables.
                    Exit Function
                End If
            End If
' Reached when the bills query is empty or UpdateDataTable fails. Both tables are dropped here,
' and Finally drops them again if they still exist.
FuncExit:
            Call DelTmpTable(strPrimaryTable)
            Call DelTmpTable(strTableName)
        Catch ex As Exception
            ' Wraps the exception with the method tag and rethrows it; Finally still runs.
            Throw LANVOVEXError(ex, "GetBillAlm", gModuleName, True)
        Finally
            ' Runs on every exit path. Setting these to Nothing clears only the local references.
            ' The non-empty checks skip names never assigned, such as strTableName when the bills
            ' query returned no rows.
            dtbTemp = Nothing : dtbALM = Nothing
            If strPrimaryTable <> "" Then Call DropTableExist(strPrimaryTable, True)
            If strTableName <> "" Then Call DropTableExist(strTableName, True)
        End Try

    End Function

#End Region

End Class
