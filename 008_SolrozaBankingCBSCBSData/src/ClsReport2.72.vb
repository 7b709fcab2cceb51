' Builds two Crystal Reports documents for loan accounts: a register of pledged security details
' and a turnover summary of credits, debits and applied interest. Each method assembles SQL by
' string concatenation and stages rows in session temp tables whose names are made unique by time,
' a random number and the terminal id. It then binds a DataTable to the first table of a template
' loaded through clsCallReport and fills page-header text objects. An empty result is signalled by
' setting the ByRef flag to False and returning Nothing, while other failures are rethrown after
' wrapping by LANVOVEXError.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OracleClient
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports Solroza.Banking.CBS.Enums.EnumClass


Partial Public Class ClsReport2
    Inherits clsCommon

    ' This module contains Reports

#Region "Report Functions"


    ''' <summary>
    ''' Lists security field values for loan accounts acno mdblStAcNo to mdblEndAcNo inclusive. A
    ''' reportFor above zero limits the list to that security base code, and any branch other than
    ''' HOBRANCHCODE limits it to that branch. Numeric coded values are turned into readable labels
    ''' before binding.
    ''' </summary>
    Public Function GetLoanSecurityRegister(ByRef blndata As Boolean, ByVal reportFor As Short, ByVal reportForTitle As String, _
  ByVal mdblStAcNo As Long, ByVal mdblEndAcNo As Long, ByVal mBranchCode As Integer, ByVal userid As String, ByVal terminalid As Integer, ByVal bankNature As Short) As ReportDocument
        Dim dt As New DataTable
        Dim RPT As New clsCallReport
        Dim securityDataTbl As String = ""
        Dim loanAccountsTbl As String = ""

        Try
            Dim sqlGetSecurityData As String
            ' All work happens only when the register template loads, and the remaining steps
            ' depend on RPT.m_Report being set by this call.
            If RPT.GetReport(ReportNos.rpt_GetLoanSecurityRegister, RptFileTypeEnum.GrdRptFile, True) Then
                ' Now.ToString("hhmmss") uses a 12-hour clock. At 10:15:07 with Rnd() = 0.4231 and
                ' terminal 7, the name is "#securityDataTbl1015074237", because Int(423.1) gives
                ' 423. The # prefix makes it a session temp table.
                securityDataTbl = "#securityDataTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

                ' Skips rows with status 9 (a null status counts as 0) and rows where all three
                ' value columns are empty or null, since len of null is null and fails the
                ' comparison.
                sqlGetSecurityData = " select * into " & securityDataTbl & " from   securitydata where  isnull(status,0) <> 9 and (len(valueV) > 0 or len(valueN) > 0 or len(valued) > 0) " _
                                & " and acno between " & mdblStAcNo & " and " & mdblEndAcNo

                If reportFor > 0 Then
                    sqlGetSecurityData = sqlGetSecurityData & " and securitybasecode = " & reportFor & " "
                End If

                ' Head office sees every branch, and any other branch sees only its own rows.
                If mBranchCode <> HOBRANCHCODE Then sqlGetSecurityData = sqlGetSecurityData & " and branchcode = " & mBranchCode

                ExecuteQuery(sqlGetSecurityData, False, 180)

                loanAccountsTbl = "#accountTbl" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid
                ' Copies only acno and name of base type 5 accounts that are not in status 9, so
                ' the join below drops securities on any other account.
                sqlGetSecurityData = "select acno,name into " & loanAccountsTbl & " from accounts where basetype=5 and isnull(status,0) <> 9 "
                If mBranchCode <> HOBRANCHCODE Then sqlGetSecurityData = sqlGetSecurityData & " and branchcode = " & mBranchCode
                ExecuteQuery(sqlGetSecurityData, False, 180)

                ' descr takes the first non-null of the text value, the numeric value cast to
                ' text, or the date in style 103 (dd/mm/yyyy). valuen is also returned raw so the
                ' loop can map codes. The inner join to accountmaster supplies clearbalance and
                ' drops accounts without a master row.
                sqlGetSecurityData = " select a.branchcode,a.acno,b.name,a.SecurityBaseCode,a.fieldnumber,a.caption,a.limitnumber,a.serialnumber,  isnull(cast(a.valueV as nvarchar),isnull(cast(a.valuen as nvarchar),  CONVERT(nvarchar(30), a.valued, 103))) descr ,am.clearbalance,a.valuen  from " _
                                & securityDataTbl & " a inner join " & loanAccountsTbl & " b on a.acno = b.acno  inner join accountmaster am on b.acno = am.acno " _
                                & " where (len(a.valueV) > 0 or len(a.valueN) > 0 or len(a.valued) > 0)  and a.acno between " & mdblStAcNo & " and " _
                                & mdblEndAcNo

                If mBranchCode <> HOBRANCHCODE Then sqlGetSecurityData = sqlGetSecurityData & " and a.branchcode = " & mBranchCode

                AddToLog("GetLoanSecurityRegister", sqlGetSecurityData)

                ' dt holds one row per security field, and the loop below reshapes it into dt1.
                dt = OpenDataTable(sqlGetSecurityData, "", True)

                Dim dt1 As New DataTable
                Dim dtSecurities As New DataTable
                Dim descr As String = ""
                Dim securityCodes() As DataRow
                Dim securityCodeDescrRow() As DataRow
                Dim securityTypeCount As Short = 0

                Dim dr1, dr As DataRow
                Dim bRates As New dBullionRates
                Dim bullionCat As New DataTable
                Dim bullionCount As Short = 0
                ' Bullion categories supply purity descriptions for federal banks. The row count
                ' guards the Select call later.
                bullionCat = bRates.GetBullionCategoryList(1)
                bullionCount = CShort(bullionCat.Rows.Count)
                Dim stat As New dStatistics
                ' Security structure codes with their descr are used to label field 4 of base code
                ' 2. securityTypeCount guards the lookup.
                dtSecurities = stat.GetList(myListOptions.AsPerCode, Enums.iEnumClass.spStatictics.SecStructCodes, "")
                securityTypeCount = CShort(dtSecurities.Rows.Count)

                ' dt1 carries the columns the template expects. valuen is used only for mapping
                ' and is not copied across.
                dt1.Columns.Add(New DataColumn("branchcode", GetType(Integer)))
                dt1.Columns.Add(New DataColumn("acno", GetType(Long)))
                dt1.Columns.Add(New DataColumn("name", GetType(String)))
                dt1.Columns.Add(New DataColumn("SecurityBaseCode", GetType(Short)))
                dt1.Columns.Add(New DataColumn("fieldnumber", GetType(Short)))
                dt1.Columns.Add(New DataColumn("caption", GetType(String)))
                dt1.Columns.Add(New DataColumn("limitnumber", GetType(Short)))
                dt1.Columns.Add(New DataColumn("serialnumber", GetType(Short)))
                dt1.Columns.Add(New DataColumn("descr", GetType(String)))
                dt1.Columns.Add(New DataColumn("clearbalance", GetType(Decimal)))
                ' Each source row yields exactly one output row, so no rows are dropped or merged
                ' here.
                For Each dr In dt.Rows
                    dr1 = dt1.NewRow
                    dr1("branchcode") = dr("branchcode")
                    dr1("acno") = dr("acno")
                    dr1("name") = dr("name") & ""
                    dr1("SecurityBaseCode") = dr("SecurityBaseCode")
                    dr1("fieldnumber") = dr("fieldnumber")
                    dr1("limitnumber") = dr("limitnumber")
                    dr1("serialnumber") = dr("serialnumber")
                    dr1("clearbalance") = dr("clearbalance")
                    dr1("caption") = dr("caption") & ""
                    dr1("descr") = dr("descr") & ""

                    ' For the listed base codes and field numbers, a numeric valuen is replaced by
                    ' a fixed label. For example, base 22, field 9, valuen 3 gives "Urban". Any
                    ' unlisted code or value leaves descr empty, so the SQL-derived text stays.
                    Select Case dr("SecurityBaseCode")
                        Case 2 'Pledge Of Gold & Silver
                            ' Field 1 holds the metal type. Values outside 1 to 3 keep the SQL
                            ' text.
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Gold"
                                    Case 2
                                        descr = "Silver"
                                    Case 3
                                        descr = "Platinum"
                                End Select
                            End If
                            ' Field 4 is looked up by code in the security structure list, and a
                            ' code with no match keeps the SQL text.
                            If dr("FieldNumber") = 4 AndAlso Val(dr("valuen") & "") > 0 AndAlso securityTypeCount > 0 Then
                                securityCodeDescrRow = dtSecurities.Select("code=" & dr("valuen"))
                                If securityCodeDescrRow.Length > 0 Then
                                    descr = securityCodeDescrRow(0)("descr") & ""
                                End If
                            End If
                            ' Field 3 is purity. Federal banks take puritydescr from the bullion
                            ' category whose code equals valuen, and other banks know only codes 1
                            ' and 2.
                            If dr("FieldNumber") = 3 Then
                                If Val(dr("valuen") & "") > 0 Then
                                    If bankNature = BankNatureEnum.Federal Then
                                        'nature of bank is : federal
                                        If bullionCount > 0 Then
                                            securityCodes = bullionCat.Select("code=" & dr("valuen"))
                                            If securityCodes.Length > 0 Then
                                                descr = securityCodes(0)("puritydescr") & ""
                                            End If
                                        End If
                                    Else
                                        Select Case Val(dr("valuen") & "")
                                            Case 1
                                                descr = "18 Cart"
                                            Case 2
                                                descr = "24 Cart"
                                        End Select
                                    End If
                                End If
                            End If

                        ' Field 1 is the certificate kind and field 10 is a payment frequency with
                        ' four codes.
                        Case 3 'pledge of FDR
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "NSC"
                                    Case 2
                                        descr = "KVP"
                                    Case 3
                                        descr = "IVP"
                                End Select
                            End If
                            If dr("FieldNumber") = 10 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Monthly"
                                    Case 2
                                        descr = "Quarterly"
                                    Case 3
                                        descr = "HalfYearly"
                                    Case 4
                                        descr = "Yearly"
                                End Select
                            End If

                        ' Only field 1 is mapped for shares and similar securities, and every
                        ' other field keeps its SQL text.
                        Case 5 'pledge of shares,debentures etc..
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Shares"
                                    Case 2
                                        descr = "Debentures"
                                    Case 3
                                        descr = "Bonds"
                                    Case 4
                                        descr = "Others"
                                End Select
                            End If

                        ' Fields 1 and 2 are shown as whole numbers. For example, valuen 1250.6
                        ' becomes "1251", while zero or negative values keep the SQL text.
                        Case 6 'pledge of asset
                            If dr("FieldNumber") = 1 OrElse dr("FieldNumber") = 2 Then
                                If Val(dr("valuen") & "") > 0 Then descr = CDbl(dr("valuen")).ToString("0")
                            End If

                        ' Field 13 is a premium frequency with five codes, where 5 is a single
                        ' payment. Field 14 is the policy kind.
                        Case 11 'keyman insurance
                            If dr("FieldNumber") = 13 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Monthly"
                                    Case 2
                                        descr = "Quarterly"
                                    Case 3
                                        descr = "Half Yearly"
                                    Case 4
                                        descr = "Yearly"
                                    Case 5
                                        descr = "Singly"
                                End Select
                            End If
                            If dr("FieldNumber") = 14 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Life Insurance"
                                    Case 2
                                        descr = "Life Bond"
                                    Case 3
                                        descr = "Unit Linked Policies"
                                    Case 4
                                        descr = "Others"
                                End Select
                            End If

                        ' Field 1 is the season and field 5 is the unit of quantity.
                        Case 14 'crop-loan
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Kharif"
                                    Case 2
                                        descr = "Rabi"
                                    Case 3
                                        descr = "Summer"
                                End Select
                            End If
                            If dr("FieldNumber") = 5 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Quintals"
                                    Case 2
                                        descr = "Kgs"
                                    Case 3
                                        descr = "Ltr"
                                End Select
                            End If

                        ' Only field 34 is mapped, to Old or New.
                        Case 19 'Pledge of Jewel..
                            If dr("FieldNumber") = 34 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Old"
                                    Case 2
                                        descr = "New"
                                End Select
                            End If

                        ' Field 1 chooses among three kinds of farm machinery.
                        Case 20 'Tractor
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Tractors"
                                    Case 2
                                        descr = "Power(Tillers)"
                                    Case 3
                                        descr = "Harvestor"
                                End Select
                            End If

                        ' Field 1 chooses among five kinds of boat and fishing gear.
                        Case 21 'Boat
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Mechanised Boats"
                                    Case 2
                                        descr = "Non Mechamised Boats"
                                    Case 3
                                        descr = "Nets"
                                    Case 4
                                        descr = "Floats"
                                    Case 5
                                        descr = "Twines"
                                End Select
                            End If

                        ' Fields 7, 8 and 9 give irrigation, tenure and area class, each checked
                        ' on its own since a row carries one field number.
                        Case 22 'Land (Pledge, Hypothecation)
                            If dr("FieldNumber") = 7 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Irrigated"
                                    Case 2
                                        descr = "Non-Irrigated"
                                    Case 3
                                        descr = "Others"
                                End Select
                            End If
                            If dr("FieldNumber") = 8 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Free Hold"
                                    Case 2
                                        descr = "Lease Hold"
                                End Select
                            End If
                            If dr("FieldNumber") = 9 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Rural"
                                    Case 2
                                        descr = "Semi-Urban"
                                    Case 3
                                        descr = "Urban"
                                    Case 4
                                        descr = "Metro"
                                End Select
                            End If

                        ' Field 1 is the animal kind and field 2 is its use, and no other cattle
                        ' field is mapped.
                        Case 23 'Cattle
                            If dr("FieldNumber") = 1 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Bullocks"
                                    Case 2
                                        descr = "Cows"
                                    Case 3
                                        descr = "Buffalos"
                                    Case 4
                                        descr = "Goats"
                                    Case 5
                                        descr = "Sheep"
                                    Case 6
                                        descr = "Pigs"
                                    Case 7
                                        descr = "Hen"
                                End Select
                            ElseIf dr("FieldNumber") = 2 Then
                                Select Case Val(dr("valuen") & "")
                                    Case 1
                                        descr = "Plaugh"
                                    Case 2
                                        descr = "Milch"
                                    Case 3
                                        descr = "Draft"
                                    Case 4
                                        descr = "Poultry"
                                End Select
                            End If
                    End Select

                    ' A mapped label replaces the SQL text only when it is not blank, so unmatched
                    ' codes keep values such as the plain number.
                    If descr.Trim.Length > 0 Then dr1("descr") = descr

                    ' Resetting descr stops a label from one row leaking into the next row, which
                    ' may have no mapping.
                    descr = String.Empty
                    dt1.Rows.Add(dr1)
                Next
                dtSecurities = Nothing
                securityCodeDescrRow = Nothing
                bRates = Nothing
                bullionCat = Nothing
                securityCodes = Nothing
                stat = Nothing

                ' With no rows, the loaded template is closed and disposed and Nothing is
                ' returned, so callers must check blndata or test for Nothing.
                If dt1.Rows.Count <= 0 Then
                    blndata = False
                    RPT.m_Report.Close()
                    RPT.m_Report.Dispose()
                    Return Nothing
                End If

                ' The reshaped table, not the raw query result, becomes the data source of the
                ' template's first table.
                RPT.m_Report.Database.Tables(0).SetDataSource(dt1)

                ' Header objects are looked up by name in PageHeaderArea1. A template lacking any
                ' of them throws, and that error is ignored so the report still returns.
                Try
                    CType(RPT.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
                    ' The title shows reportForTitle and the account range exactly as passed in.
                    CType(RPT.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = "Security Register For " & reportForTitle & ",AcNo " & mdblStAcNo & " to " & mdblEndAcNo
                    CType(RPT.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = userid & "/" & terminalid
                Catch ex As Exception
                End Try


                ' blndata becomes True only after rows are bound and the header has been
                ' attempted.
                blndata = True
            End If

            Return RPT.m_Report
        Catch ex As Exception
            ' Any SQL or report error is wrapped with the method name and module before it reaches
            ' the caller.
            Throw LANVOVEXError(ex, "GetLoanSecurityRegister", g_modName, True)
        Finally
            dt = Nothing
            RPT = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Sums credit turnover, debit turnover and applied interest per account of baseType for
    ''' transactions dated FromDate to ToDate inclusive, for accounts fromAcNo to ToAcNo. It then
    ''' adds each account's balance, limit and product code.
    ''' </summary>
    Public Function GetAdvanceLoanTurnOverReport(ByRef blnData As Boolean, ByVal baseType As Short, ByVal fromAcType As Integer, ByVal toAcType As Integer, _
         ByVal fromAcNo As Long, ByVal ToAcNo As Long, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer, ByVal RepSubTitle As String) As ReportDocument
        Dim RPT As New clsCallReport, dt As DataTable
        Dim qry As String
        Dim q_ As String = String.Empty
        Dim tableName As String = String.Empty
        Dim condition As String = String.Empty

        Try
            ' The same filter is applied inside every source subquery: date range, status 0 (null
            ' counts as 0), authorised rows and the account range.
            condition = " where trndate between '" & GetDateStringForSQL(FromDate, False) & "' " & " and '" & GetDateStringForSQL(ToDate, False) & "' and isnull(status,0)=0 and authorised=1 and acno between " & fromAcNo & " and " & ToAcNo

            ' The source depends on the working date. When both dates equal it, only
            ' dailytransactions is used. Within one month that ends before it, that month's table
            ' is used. Within one month ending on it, the month table is unioned with daily rows.
            ' Across months ending on it, monthlytransactions is unioned with daily rows.
            ' Otherwise monthlytransactions is used alone.
            If FromDate = mworkingdate AndAlso ToDate = mworkingdate Then
                tableName = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions" & condition & ")"
            ElseIf FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate <> mworkingdate Then
                ' The table name for FromDate's month comes from GetTrnMonthTableName. Since both
                ' dates share that month, one table covers the range.
                tableName = GetTrnMonthTableName(FromDate, True)
                tableName = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from " & tableName & condition & ")"
            ElseIf FromDate.Month = ToDate.Month AndAlso FromDate.Year = ToDate.Year AndAlso ToDate = mworkingdate Then
                tableName = GetTrnMonthTableName(FromDate, True)
                tableName = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from " & tableName & condition
                ' union all keeps duplicate rows, so identical postings in both tables are both
                ' counted. With working date 15 Mar and a range of 1 Mar to 15 Mar, this branch is
                ' taken.
                tableName = tableName & " union all select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions " & condition & ")"
            ElseIf (FromDate.Month <> ToDate.Month OrElse FromDate.Year <> ToDate.Year) AndAlso ToDate = mworkingdate Then
                tableName = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from monthlytransactions " & condition
                ' With working date 15 Mar and a range of 20 Feb to 15 Mar, this branch is taken
                ' and the daily rows add the current day.
                tableName = tableName & " union all select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from dailytransactions" & condition & ")"
            Else
                tableName = "(select acno,transactioncode,BranchCode,crdr,actype,amount,vouchertype,Type,status,authorised,trndate from monthlytransactions" & condition & ") "
            End If

            ' This follows the same naming scheme as the security register, with a 12-hour time, a
            ' random 0 to 999 and the terminal id.
            q_ = "#tmpAdvLoanTurnOver" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & terminalid

            ' Rows with type below 21 count as credit when crdr is 1 to 3 and as debit when crdr
            ' is 4 or more. Type 21 counts as interest whatever its crdr, and types above 21 count
            ' nowhere. For example, 500 (crdr 1, type 1), 200 (crdr 5, type 3) and 40 (type 21)
            ' give 500, 200 and 40. A side with no rows sums to null, and rows with actype 1 or
            ' below are excluded.
            qry = " select a.acno,sum(a.crTurnOver) crTurnOver,sum(a.drTurnOver) drTurnOver, sum(interestApplied) interestApplied into " & q_ & " from " _
                            & "(select m.acno,case when m.crdr < 4 and m.type < 21 then m.amount end crTurnOver,case when m.crdr > 3 and m.type < 21 then m.amount end drTurnOver, " _
                            & " case when m.type = 21 then m.amount end interestApplied,a.name  from " & tableName & " m inner join accounts a on m.acno = a.acno and a.basetype=" & baseType _
                            & " where m.trndate between '" & GetDateStringForSQL(FromDate, False) & "' " & " and '" & GetDateStringForSQL(ToDate, False) & "' and isnull(m.status,0)=0 and m.authorised=1 " _
                            & " and m.actype > 1) " _
                            & " a    group by a.acno "
            ExecuteQuery(qry, False, 180)

            ' accounttype must match on base type, currency and code to supply alphacode.
            ' LimitAmount sums limits not in status 9 that renew after ToDate, and it is null when
            ' there are none. Rows are ordered by acno.
            qry = " select a.acno,ac.name,am.clearbalance,a.crTurnOver crTurnOver,a.drTurnOver drTurnOver, interestApplied interestApplied,ac.actype,at.alphacode,ac.basetype " _
                            & " ,(select sum(amount) as LimitAmount from limitaccount where status <> 9 and renewaldate > '" & GetDateStringForSQL(ToDate, False) _
                            & "' and acno =ac.acno) as LimitAmount " _
                            & " from " & q_ & " a   " _
                            & " inner join accounts ac on a.acno = ac.acno and ac.basetype=" & baseType _
                            & " inner join accounttype at on ac.basetype = at.basetype and ac.currencycode = at.currencycode and ac.actype = at.code " _
                            & " inner join accountmaster am on a.acno = am.acno  order by a.acno "
            dt = OpenDataTable(qry, "", True)
            ' The template has not been loaded yet, so an empty result returns without any report
            ' to close.
            If dt.Rows.Count = 0 Then
                blnData = False
                Return Nothing
            End If

            ' The template loads only after data is known to exist, and a failed load returns
            ' Nothing.
            If Not RPT.GetReport(ReportNos.rpt_AdvanceLoanTurnOverReport, RptFileTypeEnum.GrdRptFile, True) Then
                Return Nothing
            End If
            AddToLog("GetMultipleProductReport", qry)
            Try
                CType(RPT.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text13"), TextObject).Text = gStrRepHeader
                CType(RPT.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text16"), TextObject).Text = userid & " / " & terminalid
                ' Both dates and the working date are printed as dd/MMM/yyyy, and the range reads
                ' "AcNo x and y".
                CType(RPT.m_Report.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("RepSubTitle"), TextObject).Text = " Advance-Loan TurnOver Report For AcNo " & fromAcNo & " and " & ToAcNo & " ,TrnDate " & FromDate.ToString("dd/MMM/yyyy") & " and " & ToDate.ToString("dd/MMM/yyyy") & " AS On " & mworkingdate.ToString("dd/MMM/yyyy")
            Catch ex As Exception
            End Try

            ' The query result is bound directly, with no reshaping, so its column names must
            ' match the template's fields.
            RPT.m_Report.Database.Tables(0).SetDataSource(dt)
            blnData = True
            Return RPT.m_Report
        Catch ex As Exception
            ' SQL and report errors are wrapped with the method name and module before being
            ' rethrown.
            Throw LANVOVEXError(ex, "GetAdvanceLoanTurnOverReport", g_modName, True)
        End Try
    End Function

#End Region

End Class
