' Builds deposit exception reports as Crystal Reports documents, choosing one by a numeric report
' code. Most codes load a layout through clsCallReport.GetReport and pick either the live
' transaction table or a month table. They then call a matching Oracle or SQL Server stored
' procedure, bind the rows to the layout's first table and write the header text objects. Codes 31
' and 33 build SQL text and run it directly, and code 31 first passes its account-type list
' through GetNumericCodeList. Codes 2, 11 and 12 hand the whole job to other builders. Every early
' exit jumps to one return label, and blndata tells the caller whether data was bound.
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data.DataTable
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Common.Functions.Functions
Imports System.Transactions


Partial Public Class ClsReport2
    Inherits clsCommon

#Region "Deposit Report "
#Region "Report  Regarding the Deposit"

    ''' <summary>
    ''' Builds one deposit exception report, selected by mintExceptionRep, and returns the filled
    ''' document. It returns Nothing when the code is unknown or the source gives no rows. Except
    ''' for codes 31 and 33, blndata is only ever set to True here, so the caller must clear it
    ''' before the call. mIntTableCode is read only by codes 5 and 13. StrAcType is read only by
    ''' code 31, and must then be a comma list of integer codes.
    ''' </summary>
    Public Function GetTDExceptionalReport(ByRef blndata As Boolean, ByVal mintExceptionRep As Int16, _
                ByVal mvrReportFor As Date, ByVal mIntTableCode As Int16, ByVal mBranchCode As Integer, _
                            ByVal mvrWorkingDate As Date, ByVal UserId As String, ByVal TerminalId As Integer, Optional ByVal mToBrCode As Integer = 0, _
                Optional ByVal StrAcType As String = "") As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' Declared with no initial value. The explicit assignment before the first branch fixes it
        ' to Nothing before any branch can jump to err1.
        Dim rptDoc As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' A fresh clsCallReport is created per call, so each call returns its own document.
        Dim myExReport As New clsCallReport
        ' Title text for codes 21, 22, 24, 25, 27 and 28, which build it first and then write it
        ' into their title object. The other codes format their titles inline.
        Dim Heading As String = ""
        Dim StStatus As Integer
        ' Holds a table name as a string, despite its Object type. Codes 3, 9, 20, 24, 25 and 28
        ' send it to their procedure, and code 31's month query and code 33 splice it into their
        ' SQL text.
        Dim mTableName As Object
        ' The table bound to the layout by most codes. Code 5 instead adds its own columns to this
        ' table, which starts empty, and fills it from mOpendepList.
        Dim mOpendep As New DataTable
        ' Second table: the raw procedure rows for code 5, which are reshaped into mOpendep, and
        ' for code 13, which are bound as returned. It also holds the sub-report rows for code 28.
        Dim mOpendepList As New DataTable
        ' Each Oracle branch assigns a new command, so parameters from an earlier call or branch
        ' never accumulate on it.
        Dim Cmd As OracleCommand
        ' SQL Server parameter array. Each branch resizes it with ReDim to exactly the number of
        ' parameters that branch fills.
        Dim para() As SqlParameter
        Dim mTmpHeading As String
        ' These two hold the caret-split segments of one code 5 row's old and new descriptions,
        ' and are reassigned on every pass of the loop.
        Dim mArrParticulars As Object
        Dim mArrTranParti As Object
        Dim mStrOpVar As String = ""
        ' Carries only the status value 9 that codes 24 and 27 pass to their procedures.
        Dim mOpVarLen As Integer
        ' SQL text for codes 31 and 33, which query tables directly instead of calling a
        ' procedure. The same text is also written to the log.
        Dim l_SQLString As String

        ' One handler covers everything up to the end of the branch chain. The inner Try blocks
        ' around header text catch only failures in the layout lookups.
        Try
            ' Zero means a single branch: the range sent to every procedure and query collapses to
            ' mBranchCode. Code 31 filters with BETWEEN, so a range with mToBrCode below
            ' mBranchCode returns no rows there.
            If mToBrCode = 0 Then
                mToBrCode = mBranchCode
            End If
            rptDoc = Nothing
            ' GetReport loads the layout into m_Report. When it returns False, nothing is fetched
            ' or bound for this code.
            If mintExceptionRep = 7 Then
                ' Layout 21 is loaded for this code, and every GetReport call in this method
                ' passes 1 as its second argument. This code has no Else, so a False result falls
                ' through to the tail and hands back whatever m_Report holds, with blndata
                ' unchanged. Codes 3, 4, 6 and 9 behave the same way, while codes that end in Else
                ' GoTo err1 return Nothing.
                If myExReport.GetReport(21, 1) = True Then

                    ' Oracle procedures return their rows through the io_cv1 cursor output
                    ' parameter. The SQL Server procedures take @-prefixed parameters plus a
                    ' return-value slot, and some have different names. A change on one side needs
                    ' the matching change on the other.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' The third argument to OpenDataTableWithSP_Oracle is 0 in every call in
                        ' this method.
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepositNewOpened", Cmd, 0)
                    Else
                        ' ReDim para(n) gives n + 1 slots, so para(3) holds the four parameters
                        ' filled below. The bound must equal the last index used.
                        ReDim para(3)

                        ' GetDBParameterWithoutCMD builds each parameter from its name, DbType,
                        ' value and direction, so the array is filled without a command object.
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)

                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        ' Every SQL Server call declares a return-value slot, but its value is not
                        ' read here.
                        para(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositNewOpenedScroll", para)
                        ' Erase releases the array after the call. The next branch that needs it
                        ' rebuilds it with ReDim.
                        Erase para

                    End If

                    ' An empty result returns Nothing and leaves blndata unchanged.
                    If Not mOpendep.Rows.Count > 0 Then
                        rptDoc = Nothing
                        GoTo err1
                    End If

                    ' Only the first table of the layout's database receives data here. Code 28
                    ' additionally feeds a sub-report of its own.
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)
                    ' Errors here are swallowed so that a layout missing one of these named text
                    ' objects still returns its data. Any assignment after the failing one is
                    ' skipped and keeps its design-time text.
                    Try


                        ' These object names belong to this layout and differ between layouts.
                        ' Each branch must use the names of the layout its own GetReport call
                        ' loads.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' The title shows mvrReportFor as two-digit day, two-digit month and
                        ' four-digit year, so the fifth day of the third month prints as 05/03
                        ' followed by the year.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit opened from the date : " & mvrReportFor.ToString("dd/MM/yyyy")
                        ' Today and TimeOfDay come from the machine clock, not the bank working
                        ' date. Codes 16, 18, 24, 25 and 27 print mvrWorkingDate in this slot
                        ' instead.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Dt: " & Today.ToString("dd/MM/yyyy") & " Time: " & TimeOfDay.ToString("HH:mm")
                        ' TerminalId follows a slash with no spaces, so user U1 on terminal 4
                        ' prints as User Id : U1/4. Codes 16 to 33 put spaces around the slash
                        ' instead.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try


                    ' blndata becomes True only after the table has been bound. The no-row check
                    ' above jumps past this line.
                    blndata = True
                End If
            ElseIf mintExceptionRep = 3 Then
                ' Layout 48. As with code 7, a False result falls through to the tail without a
                ' jump.
                If myExReport.GetReport(48, 1) Then

                    ' When the report date equals the working date, the live dailytransactions
                    ' table is read. Any other date reads the month table that
                    ' GetTrnMonthTableName returns for it. The same choice recurs for codes 4, 9,
                    ' 20, 24, 25, 31 and 33.
                    If mvrReportFor = mvrWorkingDate Then
                        ' The test compares the whole Date value, time of day included. Both dates
                        ' must carry the same time part for the live table to be chosen.
                        mTableName = "dailytransactions"
                    Else
                        mTableName = GetTrnMonthTableName(mvrReportFor)
                    End If


                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        ' The chosen table name reaches the procedure as an ordinary string
                        ' argument, and both database sides receive the same name.
                        Cmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTableName
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDEPOSITRENEWAL", Cmd, 0)
                    Else
                        ' Five slots here, one more than code 7, to hold the table name.
                        ReDim para(4)

                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositRenewal", para)
                        Erase para

                    End If


                    ' This one-line If exits the same way as code 7's block form: it returns
                    ' Nothing and leaves blndata unchanged.
                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)
                    Try
                        ' Layout 48 names its header objects txtBr, Text28 and text6. These names
                        ' cannot be swapped with code 7's txtbrname, txtRepTitle and txtSysdate.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text28"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit renewal as on date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text6"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId
                    Catch ex As Exception
                    End Try
                    blndata = True
                End If


            ElseIf mintExceptionRep = 4 Then
                ' Layout 54. No Else follows, so a failed load falls through to the tail, as in
                ' codes 7 and 3.
                If myExReport.GetReport(54, 1) = True Then

                    If mvrReportFor <> mvrWorkingDate Then
                        mTableName = GetTrnMonthTableName(mvrReportFor)
                    Else
                        mTableName = "dailytransactions"
                    End If


                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepTrntoOverdue", Cmd, 0)
                    Else
                        ReDim para(3)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositTrntoOverdue", para)
                        Erase para

                    End If

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)
                    Try
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' On layout 54, Text13 holds the title, text14 the clock line and text8
                        ' the user line.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit transfer in to over due as on date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId
                    Catch ex As Exception
                    End Try
                    blndata = True
                End If

            ElseIf mintExceptionRep = 5 Then
                ' Layout 214. The Else at the end of this block sends a failed load straight to
                ' err1, so this code then returns Nothing.
                If myExReport.GetReport(214, 1) Then

                    ' SQL Server is tested first and Oracle only in an ElseIf. A DBType that
                    ' matches neither leaves mOpendepList empty, and the check below then returns
                    ' Nothing. Codes 6 and 10 share this shape.
                    If DBType = DataBaseTypeEnum.SQLSERVER Then
                        ReDim para(4)

                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        ' The Int16 argument mIntTableCode widens to Int32 without change on the
                        ' SQL Server side.
                        para(2) = GetDBParameterWithoutCMD("@mIntTableCode", System.Data.DbType.Int32, mIntTableCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendepList = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositExtendedScroll", para)
                        Erase para
                    ElseIf DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        ' On Oracle the report date is sent under the name P_WorkingDate, while
                        ' SQL Server receives it as @mvrReportFor.
                        Cmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("P_TableCode", OracleType.Number).Value = mIntTableCode
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendepList = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepositExtended", Cmd, 0)
                    End If

                    ' The empty check runs before any columns are added, so an empty result
                    ' returns Nothing without building the table.
                    If Not mOpendepList.Rows.Count > 0 Then GoTo err1

                    ' These columns are the table the layout binds to, so their names must match
                    ' the layout's field names. DataColumn lookup ignores case when there is no
                    ' exact match, so "TrnDate", "DepositNumber" and "opr" below resolve to these
                    ' columns.
                    mOpendep.Columns.Add("trndate", GetType(Date))
                    mOpendep.Columns.Add("CustomerNumber", GetType(Int32))
                    ' acno is Decimal, while CustomerNumber and depositnumber are Int32. A source
                    ' value too large for Int32 throws when the row is filled.
                    mOpendep.Columns.Add("acno", GetType(Decimal))
                    mOpendep.Columns.Add("depositnumber", GetType(Int32))
                    mOpendep.Columns.Add("receiptnumber", GetType(String))
                    mOpendep.Columns.Add("name", GetType(String))
                    ' The period columns are Int32, so the Double returned by Val is converted on
                    ' assignment, and a fractional value is rounded to a whole number.
                    mOpendep.Columns.Add("oldperioddays", GetType(Int32))
                    mOpendep.Columns.Add("newperioddays", GetType(Int32))
                    mOpendep.Columns.Add("oldperiodmonth", GetType(Int32))
                    mOpendep.Columns.Add("newperiodmonth", GetType(Int32))
                    mOpendep.Columns.Add("oldmaturityamount", GetType(Double))
                    mOpendep.Columns.Add("newmaturityamount", GetType(Double))
                    mOpendep.Columns.Add("oldmaturitydate", GetType(Date))
                    mOpendep.Columns.Add("newmaturitydate", GetType(Date))
                    mOpendep.Columns.Add("oldintrate", GetType(Decimal))
                    mOpendep.Columns.Add("newintrate", GetType(Decimal))

                    ' These last five columns take their values straight from the procedure row,
                    ' without any splitting.
                    mOpendep.Columns.Add("OPR", GetType(String))
                    mOpendep.Columns.Add("SPR", GetType(String))
                    mOpendep.Columns.Add("AlphaCode", GetType(String))
                    mOpendep.Columns.Add("CurrencyCode", GetType(String))
                    mOpendep.Columns.Add("BranchCode", GetType(Integer))

                    Dim myRow As DataRow
                    Dim myNewRow As DataRow
                    ' One output row is built per procedure row. Every name read from myRow must
                    ' exist in the procedure's result, or the indexer throws.
                    For Each myRow In mOpendepList.Rows
                        ' NewRow gives a detached row with this table's columns. It joins the
                        ' table only at Rows.Add, so a row that throws partway through is never
                        ' added.
                        myNewRow = mOpendep.NewRow

                        ' Each assignment converts to the column type declared above. A DBNull
                        ' from the source is stored as is, because new columns allow nulls.
                        myNewRow("TrnDate") = myRow("TrnDate")
                        myNewRow("CustomerNumber") = myRow("CustomerNumber")
                        myNewRow("acno") = myRow("acno")
                        myNewRow("DepositNumber") = myRow("DepositNumber")
                        myNewRow("ReceiptNumber") = myRow("ReceiptNumber")
                        myNewRow("Name") = myRow("Name")

                        ' Olddesc and Newdesc are caret-separated. By the indices read below,
                        ' segment 0 is period days, 1 is period months, 2 is maturity date, 3 is
                        ' interest rate and 4 is maturity amount. Each description must have at
                        ' least five segments, or the index read throws and the outer handler
                        ' wraps and rethrows it.
                        mArrParticulars = Split(myRow("Olddesc"), "^")
                        mArrTranParti = Split(myRow("Newdesc"), "^")

                        ' Val takes the leading number of a segment, and text with no leading
                        ' digit gives 0. For "90^3^…^6.5^10162", oldperioddays is 90,
                        ' oldperiodmonth is 3, oldintrate is 6.5 and oldmaturityamount is 10162.
                        myNewRow("oldperioddays") = Val(IIf(IsDBNull(mArrParticulars(0)), 0, mArrParticulars(0)))
                        ' The new description is split the same way, so both descriptions must
                        ' keep the same segment order.
                        myNewRow("newperioddays") = Val(IIf(IsDBNull(mArrTranParti(0)), 0, mArrTranParti(0)))

                        myNewRow("oldperiodmonth") = Val(IIf(IsDBNull(mArrParticulars(1)), 0, mArrParticulars(1)))
                        myNewRow("newperiodmonth") = Val(IIf(IsDBNull(mArrTranParti(1)), 0, mArrTranParti(1)))

                        ' Val stops at the first character that cannot belong to a number, so a
                        ' segment such as 10162.50x gives 10162.5.
                        myNewRow("oldmaturityamount") = Val(IIf(IsDBNull(mArrParticulars(4)), 0, mArrParticulars(4)))
                        myNewRow("newmaturityamount") = Val(IIf(IsDBNull(mArrTranParti(4)), 0, mArrTranParti(4)))

                        ' The date and rate segments are stored as text, and the row converts them
                        ' to the column's Date or Decimal type. A segment that will not convert
                        ' throws while the row is being filled.
                        myNewRow("oldmaturitydate") = IIf(IsDBNull(mArrParticulars(2)), "", mArrParticulars(2))
                        myNewRow("newmaturitydate") = IIf(IsDBNull(mArrTranParti(2)), "", mArrTranParti(2))

                        myNewRow("oldintrate") = IIf(IsDBNull(mArrParticulars(3)), "", mArrParticulars(3))
                        myNewRow("newintrate") = IIf(IsDBNull(mArrTranParti(3)), "", mArrTranParti(3))

                        myNewRow("opr") = myRow("opr")
                        myNewRow("spr") = myRow("spr")
                        myNewRow("AlphaCode") = myRow("AlphaCode")
                        myNewRow("currencycode") = myRow("currencycode")
                        myNewRow("BranchCode") = myRow("BranchCode")
                        ' Output rows keep the order in which the procedure returned them, since
                        ' nothing here sorts them.
                        mOpendep.Rows.Add(myNewRow)
                    Next
                    ' The layout receives the rebuilt table, not mOpendepList.
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try

                        ' Layout 214 uses txtbankname and txtuserid, unlike code 7's txtbrname and
                        ' txtuser.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Extended as on date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try

                    blndata = True
                Else
                    ' A layout that fails to load returns Nothing at once for this code.
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 6 Then ' Deposit Over Due List
                ' Layout 37. No Else follows, so a failed load falls through to the tail.
                If myExReport.GetReport(37, 1) Then

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepNewListInstDue", Cmd, 0)
                    ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                        ReDim para(2)

                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositNewListofInstalmentDue", para)
                        Erase para
                    End If
                    If Not mOpendep.Rows.Count > 0 Then GoTo err1

                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)
                    Try

                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtBr"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        ' Code 6 sends no date to either procedure, so its title shows the working
                        ' date rather than mvrReportFor.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text8"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Installment due as on date " & mvrWorkingDate.ToString("dd/MM/yyyy")
                        ' hh is the 12-hour clock and seconds are included, so 14:05:09 prints as
                        ' 02:05:09 with no AM or PM marker. Codes 9 and 10 format the time the
                        ' same way.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text10"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try
                    blndata = True
                End If

            ElseIf mintExceptionRep = 2 Then  'dEPOSIT cHECK LIST
                ' Codes 2, 11 and 12 hand the whole job to their own builders. The jump returns
                ' that document as is and skips the shared tail, so blndata is whatever the
                ' builder set.
                rptDoc = GetDepCheckList(blndata, mvrReportFor, mvrWorkingDate, mBranchCode, UserId, TerminalId, mToBrCode)
                GoTo err1

            ElseIf mintExceptionRep = 9 Then    'Deposit Closed
                ' Layout 36. No Else follows, so a failed load falls through to the tail.
                If myExReport.GetReport(36, 1) Then


                    If mvrReportFor <> mvrWorkingDate Then
                        mTableName = GetTrnMonthTableName(mvrReportFor)
                    Else
                        mTableName = "dailytransactions"
                    End If

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrreportfor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_tablename", OracleType.VarChar).Value = mTableName
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDEPOSITCLOSED", Cmd, 0)
                    Else
                        ReDim para(4)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TableName", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositClosed", para)
                    End If

                    ' Erase runs after either database branch. On the Oracle side para was not
                    ' filled in this call and holds Nothing, which Erase accepts.
                    Erase para

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)
                    Try

                        ' Layout 36 puts the bank header in txtRepTitle and the title in Text1. So
                        ' the object named txtRepTitle holds different text here than in codes 7,
                        ' 5 and 10.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text1"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit closed as on date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text11"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try

                    blndata = True
                End If
            ElseIf mintExceptionRep = 10 Then  ' Deposit Conversion
                ' Layout 212. An Else follows, so a failed load returns Nothing.
                If myExReport.GetReport(212, 1) Then

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        ' The Oracle side again sends the report date under the name
                        ' P_WorkingDate.
                        Cmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepositConverted", Cmd, 0)
                    ElseIf DBType = DataBaseTypeEnum.SQLSERVER Then
                        ReDim para(3)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositConverted", para)
                        Erase para
                    End If

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try

                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Converted as on date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("hh:mm:ss")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId

                    Catch ex As Exception

                    End Try

                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 11 Then   'TD Notice
                ' GetTdNotice takes the branch code before both dates, unlike the check-list
                ' builder.
                rptDoc = GetTdNotice(blndata, mBranchCode, mvrReportFor, mvrWorkingDate, UserId, TerminalId, mToBrCode)
                GoTo err1
            ElseIf mintExceptionRep = 12 Then  'Deposit Lien List
                ' GetTdLien receives the literal 1 between the terminal id and the branch range,
                ' and it gets no working date.
                rptDoc = GetTdLien(blndata, mvrReportFor, mBranchCode, UserId, TerminalId, 1, mToBrCode)
                GoTo err1

            ElseIf mintExceptionRep = 13 Then  'Deposit Account Correction
                ' Layout 177. Unlike code 5, the procedure rows are bound as returned, with no
                ' reshaping.
                If myExReport.GetReport(177, 1) Then
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_mIntTableCode", OracleType.Number).Value = mIntTableCode
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendepList = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepositACCorr", Cmd, 0)
                    Else
                        ReDim para(4)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@mIntTableCode", System.Data.DbType.Int32, mIntTableCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendepList = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositACCorrection", para)
                        Erase para

                    End If

                    If Not mOpendepList.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendepList)
                    Try

                        ' Code 13 shows the second group header in place of the first. When the
                        ' layout's report type is 2, text2 is shown instead of text22. Otherwise
                        ' lblCustomerNo is hidden; it is looked up across all sections, not only
                        ' Sections(1).
                        myExReport.m_Report.ReportDefinition.Areas("GroupHeaderArea1").AreaFormat.EnableSuppress = True
                        myExReport.m_Report.ReportDefinition.Areas("GroupHeaderArea2").AreaFormat.EnableSuppress = False

                        If myExReport.mByteReportType = 2 Then
                            myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text22").ObjectFormat.EnableSuppress = True
                            myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text2").ObjectFormat.EnableSuppress = False
                        Else
                            myExReport.m_Report.ReportDefinition.ReportObjects("lblCustomerNo").ObjectFormat.EnableSuppress = True
                        End If

                        ' These four assignments follow the suppress steps in the same Try. A
                        ' missing group area or object above leaves all four at their design-time
                        ' text.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Account Correction As On " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & UserId & "/" & TerminalId
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time " & TimeOfDay.ToString("HH:mm")


                    Catch ex As Exception

                    End Try

                    blndata = True
                Else
                    GoTo err1
                End If

            ElseIf mintExceptionRep = 16 Then  'Deposit reprint list
                ' Layout 196. An Else follows, so a failed load returns Nothing.
                If myExReport.GetReport(196, 1) = True Then
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDepositReprintList", Cmd, 0)
                    Else
                        ReDim para(3)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositReprintList", para)
                        Erase para
                    End If
                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try


                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Re-Print List for Date Of Deposit From " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mvrWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId

                    Catch ex As Exception

                    End Try
                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 17 Then  '   Deposit Opened but not print list
                ' Layout 194. Its title repeats the "From" wording of code 16.
                If myExReport.GetReport(194, 1) = True Then

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDEPOPENEDNOTPRINT", Cmd, 0)
                    Else
                        ReDim para(3)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpenedbutnotPrint", para)
                        Erase para
                    End If
                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try


                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Opened but not print List for Date Of Deposit From " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId

                    Catch ex As Exception

                    End Try
                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 18 Then  ' Deposit Opened from Saving To Fixed
                ' Layout 213. An Else follows, so a failed load returns Nothing.
                If myExReport.GetReport(213, 1) = True Then
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_mvrReportFor", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDEPOPENSAVTOFIXED", Cmd, 0)
                    Else
                        ReDim para(3)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@mvrReportFor", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDepositOpenedFromSavingtoFixed", para)
                        Erase para
                    End If
                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try


                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit Opened from Saving To Fixed Deposit as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mvrWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId


                    Catch ex As Exception

                    End Try
                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 20 Then  'Deposit PreMatured
                ' Layout 215. On both sides the date parameter is named for the working date, yet
                ' it receives mvrReportFor.
                If myExReport.GetReport(215, 1) = True Then
                    If mvrReportFor = mvrWorkingDate Then
                        mTableName = "dailytransactions"
                    Else
                        mTableName = GetTrnMonthTableName(mvrReportFor)
                    End If
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_workingdate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTableName
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPLSTDEPPREMATURED", Cmd, 0)
                    Else
                        ReDim para(4)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPLSTDEPPREMATURED", para)
                    End If

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try


                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Deposit PreMatured as on Date " & mvrReportFor.ToString("dd/MM/yyyy")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId
                    Catch ex As Exception
                    End Try

                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 21 Or mintExceptionRep = 22 Then     'Deposit In Custody
                ' Layout 195 serves both codes.
                If myExReport.GetReport(195, 1) Then
                    ' Codes 21 and 22 share one layout and one procedure, and only the title
                    ' chosen here differs.
                    If mintExceptionRep = 21 Then
                        ' Only codes 21 and 22 reach this block, so Heading is always set before
                        ' it is used.
                        Heading = "Deposit In Custody for Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    ElseIf mintExceptionRep = 22 Then
                        Heading = "Deposit Release from Custody for Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    End If


                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        ' The report code itself is sent as the status argument, so renumbering 21
                        ' or 22 changes what the procedure is asked for.
                        Cmd.Parameters.Add("p_Status", OracleType.Number).Value = mintExceptionRep
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDEPOSITRELCUSTODY", Cmd, 0)
                    Else
                        ReDim para(4)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        ' @Status is Int32 while mintExceptionRep is Int16, so the value widens
                        ' without change.
                        para(2) = GetDBParameterWithoutCMD("@Status", System.Data.DbType.Int32, mintExceptionRep, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDEPOSITRELCUSTODY", para)
                    End If


                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Heading
                        ' Now gives the same calendar date as Today, and only its date part is
                        ' printed.
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId


                        ' The shared layout's RptOption formula tells it which variant to print: 0
                        ' for custody (code 21) and 1 for release (code 22).
                        If mintExceptionRep = 21 Then
                            ' The integer 0 becomes the formula text "0". The formula is set after
                            ' the four text objects in the same Try, so a missing text object also
                            ' leaves RptOption at its design-time value.
                            myExReport.m_Report.DataDefinition.FormulaFields("RptOption").Text = 0
                        ElseIf mintExceptionRep = 22 Then
                            myExReport.m_Report.DataDefinition.FormulaFields("RptOption").Text = 1
                        End If
                    Catch ex As Exception
                    End Try


                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 24 Then 'List of Interest Incomelekage
                Dim mWhereCls As String
                Dim mSQL As String
                mWhereCls = String.Empty
                ' mOpVarLen carries the value 9 into the procedure's status argument. Code 27 does
                ' the same.
                mOpVarLen = 9
                ' For code 24 the table name is resolved before the layout is loaded, so it is
                ' worked out even when GetReport fails.
                If mvrReportFor = mvrWorkingDate Then
                    ' Here and in code 25 the live table name carries a space on each side. The
                    ' other codes pass it without spaces.
                    mTableName = " dailytransactions "
                Else
                    mTableName = GetTrnMonthTableName(mvrReportFor)
                End If
                ' Layout 197. An Else follows, so a failed load returns Nothing.
                If myExReport.GetReport(197, 1) = True Then
                    Heading = "List of Interest Income Lekage for Date " & mvrReportFor.ToString("dd/MM/yyyy")

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_workingdate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTableName
                        ' p_Status receives 9 from mOpVarLen, not the report code as in codes 21
                        ' and 22.
                        Cmd.Parameters.Add("p_Status", OracleType.Number).Value = mOpVarLen
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPLSTINTINCOMELEAKAG", Cmd, 0)
                    Else
                        ReDim para(5)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@Status", System.Data.DbType.Int32, mOpVarLen, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(5) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)

                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPLSTINTINCOMELEAKAGE", para)

                    End If


                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try


                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Heading
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mvrWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId
                    Catch ex As Exception

                    End Try

                    blndata = True
                Else
                    GoTo err1
                End If

            ElseIf mintExceptionRep = 25 Then  ' List of Deleted Transaction
                ' Layout 198. The table name is chosen after the layout loads, the reverse of code
                ' 24.
                If myExReport.GetReport(198, 1) Then
                    If mvrReportFor = mvrWorkingDate Then
                        mTableName = " dailytransactions "
                    Else
                        mTableName = GetTrnMonthTableName(mvrReportFor)
                    End If
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        ' On both sides the parameter order puts the date and the table name
                        ' before the branch range.
                        Cmd.Parameters.Add("P_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("P_TableName", OracleType.VarChar).Value = mTableName
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDELETEDTRAN", Cmd, 0)
                    Else
                        ReDim para(4)

                        para(0) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDELETEDTRAN", para)
                    End If

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1

                    ' The heading is built only after rows are found, but still before binding.
                    Heading = "List of Deleted Transaction for Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)


                    Try

                        ' The deposit number label and field are hidden on this layout for the
                        ' deleted-transaction list.
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("lblDepNo").ObjectFormat.EnableSuppress = True
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Depositnumber1").ObjectFormat.EnableSuppress = True

                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Heading
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & mvrWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId

                    Catch ex As Exception
                    End Try

                    blndata = True
                Else
                    GoTo err1
                End If

            ElseIf mintExceptionRep = 27 Then 'Deposit Related Standing Instruction Un-Executed List
                mOpVarLen = 9
                ' Layout 199. An Else follows, so a failed load returns Nothing.
                If myExReport.GetReport(199, 1) = True Then

                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        ' Status comes first in both parameter lists for this procedure.
                        Cmd.Parameters.Add("p_Status", OracleType.Number).Value = mOpVarLen
                        Cmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("P_BranchCode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("P_TOBranchCode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPDEPORELATEDSI", Cmd, 0)
                    Else
                        ReDim para(4)
                        para(0) = GetDBParameterWithoutCMD("@Status", System.Data.DbType.Int32, mOpVarLen, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPDEPORELATEDSI", para)
                    End If

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    Heading = "Deposit Related Standing Instruction Un-Executed List for Date " & mvrReportFor.ToString("dd/MM/yyyy")
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)


                    Try

                        ' Five objects are hidden on layout 199. If any one is missing, the rest
                        ' of the Try is skipped, header texts included.
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text12").ObjectFormat.EnableSuppress = True
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("text14").ObjectFormat.EnableSuppress = True
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Text15").ObjectFormat.EnableSuppress = True
                        '19-Dec-2011-----
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("receiptnumber1").ObjectFormat.EnableSuppress = True
                        myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("Field7").ObjectFormat.EnableSuppress = True
                        '19-Dec-2011

                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbankname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Heading
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & mvrWorkingDate.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId

                    Catch ex As Exception
                    End Try


                    blndata = True
                Else
                    GoTo err1
                End If
            ElseIf mintExceptionRep = 28 Then  'Receipt Book Received from Print To HO, Recceived Date: 
                ' Layout 251. An Else follows, so a failed load returns Nothing.
                If myExReport.GetReport(251, 1) Then
                    ' Branches other than head office read fdbranchstock, and head office reads
                    ' fdstock. The branch heading prints the month as an abbreviated name
                    ' (dd/MMM/yyyy), while the head office heading prints it as digits.
                    If mBranchCode <> HOBRANCHCODE Then
                        ' The table and heading depend only on mBranchCode, and mToBrCode plays no
                        ' part in the choice.
                        mTableName = "fdbranchstock"
                        Heading = "Receipt Book Received from HO To Branch, Received Date : " & mvrReportFor.ToString("dd/MMM/yyyy")
                    Else
                        mTableName = "fdstock"
                        Heading = "Receipt Book Received from Print To HO, Received Date : " & mvrReportFor.ToString("dd/MM/yyyy")
                    End If


                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("p_WorkingDate", OracleType.DateTime).Value = mvrReportFor
                        Cmd.Parameters.Add("p_TableName", OracleType.VarChar).Value = mTableName
                        Cmd.Parameters.Add("p_tobranchcode", OracleType.Number).Value = mToBrCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        mOpendep = OpenDataTableWithSP_Oracle("VSTL_REPEXCPRECPTBOOKRECV", Cmd, 0)
                    Else
                        ReDim para(4)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@WorkingDate", System.Data.DbType.DateTime, mvrReportFor, ParameterDirection.Input)
                        para(2) = GetDBParameterWithoutCMD("@TableName ", System.Data.DbType.String, mTableName, ParameterDirection.Input)
                        para(3) = GetDBParameterWithoutCMD("@TOBranchCode", System.Data.DbType.Int32, mToBrCode, ParameterDirection.Input)
                        para(4) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        mOpendep = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPRECPTBOOKRECV", para)
                    End If

                    If Not mOpendep.Rows.Count > 0 Then GoTo err1
                    ' The summary sub-report gets its own data, filtered by branch only. It is
                    ' fetched only after the main result has rows.
                    If DBType = DataBaseTypeEnum.ORACLE Then
                        Cmd = New OracleCommand
                        Cmd.Parameters.Add("p_branchcode", OracleType.Number).Value = mBranchCode
                        Cmd.Parameters.Add("io_cv1", OracleType.Cursor).Direction = ParameterDirection.Output
                        ' The sub-report rows go into mOpendepList. No row-count check follows, so
                        ' an empty summary is still bound.
                        mOpendepList = OpenDataTableWithSP_Oracle("VSTL_REPEXCPRECPTBOOKRECVSUB", Cmd, 0)

                    Else
                        ' Two slots: the branch code and the return value.
                        ReDim para(1)
                        para(0) = GetDBParameterWithoutCMD("@BranchCode", System.Data.DbType.Int32, mBranchCode, ParameterDirection.Input)
                        para(1) = GetDBParameterWithoutCMD("@ReturnVal", System.Data.DbType.Int16, 0, ParameterDirection.ReturnValue)
                        mOpendepList = OpenDataTableWithStoredProc("LANVOVEX_REPEXCPRECPTBOOKRECVSUB", para)
                    End If
                    ' The main rows bind to the main layout, and the summary binds to the
                    ' sub-report inside the Try below.
                    myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                    Try
                        ' The sub-report name must match the one embedded in the layout this code
                        ' loads.
                        myExReport.m_Report.Subreports("rptFDOutStandingSummary").Database.Tables(0).SetDataSource(mOpendepList)

                        ' The report footer is hidden. Because this follows the sub-report binding
                        ' in the same Try, a missing sub-report name leaves the footer visible and
                        ' every header text at its design-time value.
                        myExReport.m_Report.ReportDefinition.Areas("ReportFooterArea1").AreaFormat.EnableSuppress = True

                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtbrname"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = Heading
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Date : " & Now.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
                        CType(myExReport.m_Report.ReportDefinition.Sections(1).ReportObjects("txtuserid"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "UserID : " & UserId & " / " & TerminalId

                    Catch ex As Exception

                    End Try

                    blndata = True
                Else
                    GoTo err1
                End If

            ElseIf mintExceptionRep = 31 Then
                ' Layout 10114. When it fails, the code-list check and both queries are skipped.
                If myExReport.GetReport(10114, 1) Then
                    ' StrAcType is concatenated into the IN list of the query below, so it
                    ' passes through GetNumericCodeList first. A non-numeric segment raises
                    ' ArgumentException here, before any SQL text is built.
                    Dim mAcTypeList As String = GetNumericCodeList(StrAcType)

                    If mvrReportFor = mvrWorkingDate Then
                        mTableName = "dailytransactions"

                        ' Working-date query. It returns one row per live branch and account
                        ' type of base type 6 in the code list. OpBalance sums Depositamount
                        ' of deposits dated before the report date; status 3 rows count only
                        ' if renewed before that date, and status 9 rows only if closed on or
                        ' after it. Debit takes crdr above 3 and Credit takes crdr below 4, so
                        ' each crdr value lands in exactly one column. Type 21 and types 26
                        ' and up are left out, as are unauthorised or non-zero-status
                        ' transactions. Unlike the month-table query, these sums read
                        ' dailytransactions with no trndate filter.
                        l_SQLString = " select at.BranchCode,t.code,t.alphacode, " & _
                                       " " & GetIsNullForSQL() & "(sum(f.ClosingBalance),0) as OpBalance, " & _
                                       "" & GetIsNullForSQL() & "((select  sum(amount) from dailytransactions where type<26 and type<>21 and authorised" & _
                                       " =1 and " & GetIsNullForSQL() & "(status,0) =0 and actype =t.Code and BranchCode = at.BranchCode and crdr > 3  ),0)  as Debit,  " & _
                                       " " & GetIsNullForSQL() & "((select  sum(amount) from dailytransactions where type<26 " & _
                                       " and type<>21 and authorised =1 and  " & GetIsNullForSQL() & _
                                       "(status,0) =0 and actype =t.Code and BranchCode = at.BranchCode and crdr < 4  ),0)  as Credit " & _
                                       " from  accounttype t, AccountTypeBranchParameters at   left outer join " & _
                                       " (Select scheme, BranchCode, sum(Depositamount) as ClosingBalance  from depositmaster" & _
                                       " where (depositdate < '" & GetDateStringForSQL(mvrReportFor) & _
                                       "' or renewaldate < '" & GetDateStringForSQL(mvrReportFor) & _
                                       "') and dateofdeposit < '" & GetDateStringForSQL(mvrReportFor) & "' " & _
                                       " and (" & GetIsNullForSQL() & "(Status,0) <>  3 or  " & GetIsNullForSQL() & _
                                       "(status,0) = 3 and renewaldate <'" & GetDateStringForSQL(mvrReportFor) & _
                                       "') " & " and (" & GetIsNullForSQL() & "(status,0) <> 9 or (" & GetIsNullForSQL() & _
                                       "(status,0) = 9 and closingdate >= '" & GetDateStringForSQL(mvrReportFor) & _
                                       "')) group by scheme, BranchCode ) f on f.scheme = at.Code and f.BranchCode = at.BranchCode " & _
                                       " where(t.basetype = 6) and t.code in (" & mAcTypeList & ") and at.Code=t.Code and at.BranchCode between  " & _
                                       mBranchCode & " and  " & mToBrCode & _
                                       "  and at.Live=1  group by at.BranchCode,t.alphacode,t.code "

                        ' OpenDataTable runs the text as built. The only values spliced in are
                        ' the checked code list, the two integer branch codes and dates
                        ' formatted by GetDateStringForSQL.
                        mOpendep = OpenDataTable(l_SQLString)

                    Else
                        ' The month table name from GetTrnMonthTableName is spliced into the FROM
                        ' clause of both the Debit and the Credit subquery.
                        mTableName = GetTrnMonthTableName(mvrReportFor)

                        ' Month-table query with the same shape as the one above. Here the
                        ' Debit and Credit sums are limited to trndate equal to the report
                        ' date. The deposit-date test pairs depositdate with rows not in
                        ' status 3, and renewaldate with status 3 rows.
                        l_SQLString = " select at.BranchCode,t.code,t.alphacode, " & _
                                    " " & GetIsNullForSQL() & "(sum(f.ClosingBalance),0) as OpBalance," & _
                                    " " & GetIsNullForSQL() & "((select  sum(amount) from " & mTableName & _
                                    "  where trndate = '" & GetDateStringForSQL(mvrReportFor) & _
                                    "' and type<26 and type<>21 and authorised =1 and " & _
                                    GetIsNullForSQL() & "(status,0) =0 and actype =t.Code and BranchCode = at.BranchCode and crdr > 3  ),0)  as Debit,  " & _
                                    " " & GetIsNullForSQL() & "((select  sum(amount) from " & mTableName & _
                                    "  where trndate = '" & GetDateStringForSQL(mvrReportFor) & _
                                    "' and type<26  and type<>21 and authorised =1 and  " & _
                                    GetIsNullForSQL() & "(status,0) =0 and actype =t.Code and BranchCode = at.BranchCode and crdr < 4  ),0)  as Credit " & _
                                    " from  accounttype t, AccountTypeBranchParameters at  " & _
                                    " left outer join " & _
                                    " (Select scheme, BranchCode, sum(Depositamount) as ClosingBalance " & _
                                    " from depositmaster where ((depositdate < '" & GetDateStringForSQL(mvrReportFor) & _
                                    "' and " & GetIsNullForSQL() & "(status,0)<> 3) or (renewaldate < '" & _
                                    GetDateStringForSQL(mvrReportFor) & "' and " & GetIsNullForSQL() & _
                                    "(status,0) = 3)) and dateofdeposit < '" & _
                                    GetDateStringForSQL(mvrReportFor) & "' " & _
                                    " and (" & GetIsNullForSQL() & "(Status,0) <>  3 or  " & GetIsNullForSQL() & _
                                    "(status,0) = 3 and renewaldate <'" & GetDateStringForSQL(mvrReportFor) & "') " & _
                                    " and (" & GetIsNullForSQL() & "(status,0) <> 9 or (" & GetIsNullForSQL() & _
                                    "(status,0) = 9 and closingdate >= '" & GetDateStringForSQL(mvrReportFor) & _
                                    "')) group by scheme, BranchCode ) f on f.scheme = at.Code and f.BranchCode = at.BranchCode " & _
                                    " where(t.basetype = 6) and t.code in (" & mAcTypeList & _
                                    ") and at.Code=t.Code and at.BranchCode between  " & mBranchCode & _
                                    " and  " & mToBrCode & "  and at.Live=1  group by at.BranchCode,t.alphacode,t.code "

                        mOpendep = OpenDataTable(l_SQLString)
                    End If

                End If

                ' When GetReport fails, l_SQLString is never assigned and mOpendep is still
                ' the empty table from the declarations. The zero-row check below then returns
                ' Nothing.
                AddToLog("GetTDExceptionalReport", l_SQLString)

                ' Codes 31 and 33 clear blndata explicitly when there are no rows. The other
                ' codes leave the caller's value untouched on that path.
                If mOpendep.Rows.Count = 0 Then
                    blndata = False
                    rptDoc = Nothing
                    GoTo err1
                End If

                ' Codes 31 and 33 look up their header objects in the first section of
                ' PageHeaderArea1, not through Sections(1).
                CType(myExReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DAILY EXTRACT REPORT FOR THE DATE OF  : " & mvrReportFor.ToString("dd/MMM/yyyy")
                CType(myExReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(myExReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & " / " & TerminalId


                ' Code 31 binds the data after writing the headers, the reverse of the
                ' procedure-based codes.
                myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)

                blndata = True
            ElseIf mintExceptionRep = 33 Then
                ' Layout 10198. Its header writes below are also outside any inner Try.
                If myExReport.GetReport(10198, 1) Then

                    If mvrReportFor = mvrWorkingDate Then
                        mTableName = "dailytransactions"
                    Else
                        mTableName = GetTrnMonthTableName(mvrReportFor)
                    End If

                    ' Selects system-generated, status 0 transactions from voucher source 201
                    ' with crdr 3 on the report date. They must belong to deposits with
                    ' interestindicator 2 whose interestamount differs from interestpaid. An
                    ' account drops out if the same day holds a crdr 6 entry with the same
                    ' deposit number and tdbatchnumber. Accounts with status 9, or whose
                    ' branch differs from the transaction's branch, are also left out. Rows
                    ' come ordered by acno.
                    l_SQLString = " select t.Auto,t.Acno,a.Name,at.AlphaCode,at.AccountName, " & _
                                   "t.Amount,t.TrnDate,t.BranchCode,t.Particulars,t.EntryNode, " & _
                                   "t.ScrollID, t.AcType, d.DepositNumber, d.DepositAmount, d.DepositDate, d.MaturityDate " & _
                                   " from " & mTableName & "  t,depositmaster d " & _
                                   " inner join accounts a on d.Acno = a.Acno " & _
                                   " inner join accounttype at on a.actype = at.Code " & _
                                   " where t.depositnumber <> 0 And " & GetIsNullForSQL() & _
                                   "(t.status,0) = 0 And t.systemgenerated = 1 And t.vouchertakenfrom = 201 " & _
                                   " and trndate = '" & GetDateStringForSQL(mvrReportFor) & "' " & _
                                   " and t.acno =d.acno and t.depositnumber =d.depositnumber and d.interestindicator = 2  " & _
                                   " and t.crdr = 3 " & _
                                   " and d.interestamount <>  d.interestpaid " & _
                                   "    and d.acno not in(select acno from " & mTableName & " where " & GetIsNullForSQL() & _
                                   "(status,0) = 0 and trndate = '" & GetDateStringForSQL(mvrReportFor) & "' and systemgenerated = 1 " & _
                                   "    and vouchertakenfrom = 201 and depositnumber = t.depositnumber and crdr = 6 and tdbatchnumber = t.tdbatchnumber) and " & _
                                   GetIsNullForSQL() & "(a.Status,0)<>9 and a.BranchCode = t.BranchCode " & _
                                   " order by t.acno "

                    ' The values spliced into this text are the table name chosen above and
                    ' dates from GetDateStringForSQL.
                    mOpendep = OpenDataTable(l_SQLString)

                End If
                ' Same as for code 31: if GetReport fails, mOpendep is still empty and the
                ' check below returns Nothing.
                AddToLog("GetTDExceptionalReport", l_SQLString)

                If mOpendep.Rows.Count = 0 Then
                    blndata = False
                    rptDoc = Nothing
                    GoTo err1
                End If

                ' The same three header objects as code 31, looked up in the first section of
                ' PageHeaderArea1.
                CType(myExReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text14"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "DEPOSIT INTEREST NOT PAID REPORT FOR THE DATE OF  : " & mvrReportFor.ToString("dd/MMM/yyyy")
                CType(myExReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                CType(myExReport.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = UserId & " / " & TerminalId

                myExReport.m_Report.Database.Tables(0).SetDataSource(mOpendep)



                blndata = True

            Else
                ' An unrecognised report code returns Nothing without loading a layout.
                GoTo err1
            End If


            ' The document held by myExReport passes to the caller. The local references are
            ' released once it has been taken.
            rptDoc = myExReport.m_Report
            ' Setting these to Nothing does not dispose the ReportDocument. Disposing it is left
            ' to whoever receives rptDoc.
            mOpendep = Nothing
            mOpendepList = Nothing
            myExReport = Nothing
        Catch ex As Exception
            ' Exceptions that escape the inner handlers are wrapped by LANVOVEXError with this
            ' method's name and module, then rethrown. The caller gets no document on that path.
            Throw LANVOVEXError(ex, "GetTdExceptionalReport", g_modName)
        End Try
' All early exits land here. rptDoc is still Nothing on these paths, except for codes 2, 11 and
' 12, which arrive with the document their builder returned.
err1:
        ' The result is Nothing, a delegated builder's document or the filled layout. Codes 7, 3,
        ' 4, 6 and 9 can return a document with blndata unchanged when their layout fails to load,
        ' so blndata alone does not tell the cases apart.
        Return rptDoc

    End Function

    ''' <summary>
    ''' Turns a comma-separated list of account-type codes into a canonical list for the IN clause
    ''' of the code 31 query. Every segment must parse as a whole number, or ArgumentException is
    ''' thrown. Example: " 12, 7 ,030" returns "12,7,30".
    ''' </summary>
    Private Function GetNumericCodeList(ByVal mCodes As String) As String
        ' Nothing is treated as an empty list, which then fails parsing below.
        If mCodes Is Nothing Then mCodes = ""
        ' Split keeps empty segments, so "12,,7" yields an empty middle part and throws. An empty
        ' or blank list throws the same way.
        Dim mParts() As String = mCodes.Split(","c)
        ' mValue receives each parsed segment in turn and is written back into mParts before the
        ' next pass.
        Dim mValue As Long
        ' Segments are checked from left to right and the first bad one throws, so the caller
        ' never gets a partly converted list.
        For i As Integer = 0 To mParts.Length - 1
            ' NumberStyles.Integer with InvariantCulture allows only surrounding spaces, an
            ' optional leading sign and digits. "1.5", "1e3" and "12a" are rejected, "+5" becomes
            ' "5", and a value outside the Long range also fails and throws.
            If Not Long.TryParse(mParts(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, mValue) Then
                ' In code 31 this is raised inside GetTDExceptionalReport's Try, so the caller
                ' receives it wrapped rather than as a bare ArgumentException.
                Throw New ArgumentException("Invalid account type list.", "mCodes")
            End If
            ' The parsed value is written back, not the trimmed text, so only digits and an
            ' optional minus sign reach the SQL text.
            mParts(i) = mValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        ' A single code comes back alone, and a leading minus is kept: "-3, 4" returns "-3,4".
        Return String.Join(",", mParts)
    End Function

#End Region

    '------------------------------------------------------------------------------
#End Region


End Class
