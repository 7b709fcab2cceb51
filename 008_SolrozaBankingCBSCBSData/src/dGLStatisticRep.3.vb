' Builds a check-list table for one report and writes report lines into a staging table through
' OleDb. GetCheckList parses the report number, recreates the target table and reads the account
' mapping for that report once. For each comma-separated report date it then pulls branch 9999
' balances and inserts one row per mapped account. InsertStofPos inserts a full report line or
' updates one amount column in the table named by strVTmpTable, taking header and print settings
' from class fields. Both return True on success and False on any exception.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb
Imports System.Globalization

Partial Public Class dGLStatisticRep
    Inherits DataCommon

    Public Function GetCheckList(ByVal mTableName As String, ByVal mReportNo As String, ByVal mRepDate As Object, ByVal mBranchSelection As String) As Boolean
        Try
            Dim dt As New DataTable
            Dim cmdDest As New OleDbCommand
            Dim dtUp As New DataTable
            Dim strSql As String
            Dim decRepNo As Decimal

            ' NumberStyles.Integer rejects fractions and letters, so "12" becomes "12" while
            ' "12.5" or "abc" return False before any table is touched; only the reformatted
            ' number is spliced into the SQL.
            If Not Decimal.TryParse(mReportNo, NumberStyles.Integer, CultureInfo.InvariantCulture, decRepNo) Then
                GetCheckList = False
                Exit Function
            End If
            Dim strRepNo As String = decRepNo.ToString(CultureInfo.InvariantCulture)

            CheckTableExists(mTableName)
            ' Any existing table of this name is dropped and recreated, so each call starts empty;
            ' the column order here is the order the positional INSERT below fills.
            DropTableExist(mTableName, True)
            strSql = "CREATE TABLE " & mTableName & "( " & _
                     "ALMNO numeric(6,0) Not Null, ALMDESC varchar(500) Null, " & _
                     "ACNO numeric(15,0) Null, " & _
                     "ACNAME varchar(35) NULL, ACPERCN Numeric (6,2), " & _
                     "BALCRDR Char(1) Null, RBAL DECIMAL (19,2) Null, " & _
                     "REPDATE INT NOT NULL)"

            With cmdDest
                .CommandType = CommandType.Text
                .CommandText = strSql
            End With

            ExecuteCommand(cmdDest, False)

            Dim MultiDate() As String
            Dim varRepDate As String
            ' The loop index is a Byte, so a list with more than 256 dates overflows it and the
            ' Catch returns False.
            Dim itmpDate As Byte
            MultiDate = Split(mRepDate, ",")
            'Multiple Date
            strSql = "select b.almno,b.almdesc,a.acnos,a.acpercn,a.BalCrdr from STMAPACNO a,STMAP b " & _
                     "Where b.ALMNo = a.ALMNo And b.repno=" & strRepNo & " AND A.REPNO=" & strRepNo

            dt = New DataTable
            ' The mapping rows are read once and reused for every date in the list.
            dt = OpenDataTable(strSql, TableName, True)
            For itmpDate = LBound(MultiDate) To UBound(MultiDate)
                ' An entry equal to "Null" ends processing, and any dates after it are ignored.
                If MultiDate(itmpDate) = "Null" Then Exit For
                ' Dates before varWDate sum closingbalance from balances up to that date; later
                ' dates use the current clearbalance in glpl with no date filter. AcNo is the last
                ' character of Actype followed by the account number, e.g. Actype 2 with Acno
                ' 9999002010000 gives "29999002010000". Balances are negated for type 1 above
                ' 9999001050000 or type 2 at or below 9999002050000, so Acno 9999001060000 of type
                ' 1 is stored with its sign flipped.
                If CDate(MultiDate(itmpDate)) < CDate(varWDate) Then
                    strSql = "Select " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, _
                             "substr(b.Actype, length(b.Actype), 1) || RTrim(Ltrim(cast(A.Acno as varchar(20))))", _
                             " Right(b.Actype,1)+RTrim(Ltrim(cast(A.Acno as varchar(20))))") & _
                             " As AcNo ,b.name, SUM(CASE WHEN (b.ACTYPE=1 AND A.ACNO>9999001050000) OR (b.ACTYPE=2 AND A.ACNO<=9999002050000)" & _
                             " THEN " & GetIsNullForSQL() & "(a.closingbalance,0) * -1 ELSE " & GetIsNullForSQL() & "(a.closingbalance,0) END) AS RBAL " & _
                             " from balances a, accounts b Where a.AcNo = b.AcNo And a.BranchCode = b.BranchCode " & _
                             " and a.trndate <= '" & GetDateStringForSQL(CDate(MultiDate(itmpDate)), False) & "' and a.branchcode =9999 GROUP BY b.ACTYPE,A.ACNO,b.name"
                ElseIf CDate(MultiDate(itmpDate)) >= CDate(varWDate) Then
                    strSql = "Select " & IIf(DBType = EnumClass.DataBaseTypeEnum.Oracle, _
                             "substr(b.Actype, length(b.Actype), 1) || RTrim(Ltrim(cast(A.Acno as varchar(20))))", _
                             " Right(b.Actype,1)+RTrim(Ltrim(cast(A.Acno as varchar(20))))") & _
                             " As AcNo ,b.name, SUM(CASE WHEN (b.ACTYPE=1 AND A.ACNO>9999001050000) OR (b.ACTYPE=2 AND A.ACNO<=9999002050000)" & _
                             " THEN " & GetIsNullForSQL() & "(a.clearbalance,0) * -1 ELSE " & GetIsNullForSQL() & "(a.clearbalance,0) END) AS RBAL " & _
                             " from glpl a, accounts b Where a.AcNo = b.AcNo And a.BranchCode = b.BranchCode " & _
                             " and a.branchcode =9999 GROUP BY b.ACTYPE,A.ACNO,b.name"
                End If
                dtUp = New DataTable
                dtUp = OpenDataTable(strSql, TableName, True)
                ' An empty balance result ends the function with its default False, leaving the
                ' recreated table and any rows from earlier dates in place.
                If dtUp.Rows.Count <= 0 Then Exit Function

                Dim objRow As DataRow, adrow As DataRow
                Dim adCntr As Short
                Dim itmpAcNos() As String
                For Each objRow In dt.Rows
                    ' AcNos holds comma-separated keys in the same prefixed form as the AcNo built
                    ' above; a null value yields a single empty key.
                    itmpAcNos = Split(objRow("AcNos") & "", ",")
                    For adCntr = 0 To UBound(itmpAcNos) 'Acnos from Acnos Table
                        cmdDest.CommandText = "INSERT INTO " & mTableName & " VALUES(?,?,?,?,?,?,?,?)"
                        ' Parameters are created on the first insert only and reused afterwards,
                        ' so the name and balance slots are reset for every key and stay empty and
                        ' zero when no balance row matches.
                        If cmdDest.Parameters.Count = 0 Then
                            For intPrm As Integer = 0 To 7
                                cmdDest.Parameters.Add(New OleDbParameter())
                            Next
                        End If
                        cmdDest.Parameters(0).Value = Val(objRow("ALMNo") & "")
                        cmdDest.Parameters(1).Value = objRow("ALMDESC") & ""
                        ' Mid from position 2 drops the one-character type prefix, so
                        ' "29999002010000" is stored as 9999002010000.
                        cmdDest.Parameters(2).Value = Mid(itmpAcNos(adCntr), 2)
                        cmdDest.Parameters(3).Value = ""
                        cmdDest.Parameters(6).Value = 0

                        For Each adrow In dtUp.Rows
                            ' If several balance rows share the key, the last one scanned supplies
                            ' the name and balance.
                            If adrow("AcNo") = itmpAcNos(adCntr) Then
                                cmdDest.Parameters(3).Value = adrow("Name") & ""
                                cmdDest.Parameters(6).Value = Val(adrow("rbal") & "")
                            End If
                        Next adrow
                        cmdDest.Parameters(4).Value = Val(objRow("aCPERCN") & "")
                        cmdDest.Parameters(5).Value = objRow("BALCRDR") & ""
                        ' REPDATE is stored as the integer produced by FormatRepDate for this
                        ' date.
                        cmdDest.Parameters(7).Value = CInt(FormatRepDate(MultiDate(itmpDate)))
                        ExecuteCommand(cmdDest, False)
                    Next
                Next objRow
            Next itmpDate
            GetCheckList = True
        Catch ex As Exception
            GetCheckList = False
        End Try
    End Function

    Private Function InsertStofPos(ByVal mReportNo As String, ByVal mALMNo As Object, _
                                ByVal malmDesc As Object, ByVal malmflag As Object, _
                                ByVal mAmt As Object, ByVal mNewPg As String, ByVal HeadType As Object, _
                                ByVal AddUpd As String, ByVal strAmountFld As String, _
                                ByVal Drawline As Object, ByVal RefNo As Object, ByVal RiskWght As Object, _
                                ByVal ConvFact As Object, ByVal StdRatio As Object, ByVal PrnWithoutDecimal As Object) As Boolean
        Try
            Dim cmdDest As New OleDbCommand

            With cmdDest
                .CommandType = CommandType.Text
                ' AddUpd "I" inserts a complete line; any other value updates only the amount
                ' column. strAmountFld is spliced in as a column name and so chooses which amount
                ' column is written.
                If AddUpd = "I" Then
                    .CommandText = "INSERT INTO " & strVTmpTable & "(REPNO,ALMNO,ALMDESC," & strAmountFld & ",ALMFLAG,NEWPAGEBEF,PRNFLAG,SPECIALFLD,DRAWLINE,REFNO,RISKPER," & _
                                   "CONVFCT,STDRATIO,SHOWWODECIMAL,TITLE,DESCR,REPHEADER,REPFOOTER) " & _
                                   "VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                    ' OleDb binds parameters by position, so these 18 values must stay in the
                    ' order of the column list above.
                    For intPrm As Integer = 0 To 17
                        .Parameters.Add(New OleDbParameter())
                    Next

                    .Parameters(0).Value = mReportNo
                    .Parameters(1).Value = mALMNo
                    .Parameters(2).Value = malmDesc
                    .Parameters(3).Value = mAmt
                    .Parameters(4).Value = malmflag
                    .Parameters(5).Value = mNewPg
                    ' strPrnFlag, strRTitle, strRDescr, strRepHd and strRepFtr are class fields
                    ' and must be set before an insert.
                    .Parameters(6).Value = strPrnFlag
                    .Parameters(7).Value = HeadType
                    .Parameters(8).Value = Drawline
                    .Parameters(9).Value = Val(RefNo)
                    .Parameters(10).Value = Val(RiskWght)
                    .Parameters(11).Value = Val(ConvFact)
                    ' An empty StdRatio is stored as a database null rather than an empty string.
                    .Parameters(12).Value = IIf(StdRatio = "", DBNull.Value, StdRatio)
                    .Parameters(13).Value = PrnWithoutDecimal
                    .Parameters(14).Value = strRTitle
                    .Parameters(15).Value = strRDescr
                    .Parameters(16).Value = strRepHd
                    .Parameters(17).Value = strRepFtr
                Else
                    ' The update matches report number, line number and description together, and
                    ' every matching row gets the new amount.
                    .CommandText = "UPDATE " & strVTmpTable & " SET " & strAmountFld & "=? WHERE REPNO=? AND ALMNO=? AND ALMDESC=?"
                    For intPrm As Integer = 0 To 3
                        .Parameters.Add(New OleDbParameter())
                    Next
                    .Parameters(0).Value = mAmt
                    .Parameters(1).Value = mReportNo
                    .Parameters(2).Value = mALMNo
                    .Parameters(3).Value = malmDesc
                End If
            End With

            ' A new command is built on every call, so insert and update parameters never mix.
            ExecuteCommand(cmdDest, False)
            InsertStofPos = True
        Catch ex As Exception
            InsertStofPos = False
        End Try
    End Function

End Class
