' Builds the DD summary Crystal Report for one transaction date and currency. GetDDSummary first
' picks the branch filter, then loads report template 9164 through clsCallReport. It picks the
' transaction table by comparing FDate with the working date. It then assembles one UNION ALL
' query of twelve SELECT blocks: six crdr/Type combinations, each run once over general-ledger
' accounts (glpl with accountnature 5, account range OFACNo..OTACNo) and once over ConstituentBank
' accounts (range CFACNO..CTACNo). The result rows are bound to the report, header text objects
' are filled in, and blnData tells the caller whether any rows were found.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.Enums
Imports CustomEnums = Solroza.Banking.CBS.Enums
Partial Public Class clsReport4
    Inherits clsCommon

    ''' <summary>
    ''' Returns the loaded ReportDocument, or Nothing with blnData set to False when the query
    ''' returns no rows. Only FDate, Branchcode, currencycode, the two account ranges, mworkingdate,
    ''' mbranchcode, userid and terminalid are read in the body. Any exception is passed to
    ''' LANVOVEXError and rethrown.
    ''' </summary>
    Public Function GetDDSummary(ByRef blnData As Boolean, ByVal FDate As Date, ByVal Branchcode As Integer, ByVal BranchName As String, ByVal currencycode As String, ByVal OFACNo As Double, ByVal OTACNo As Double, ByVal OFACName As String, ByVal OTACName As String, ByVal CFACNO As Double, ByVal CTACNo As Double, ByVal CFACNAme As String, ByVal CTACName As String, ByVal EnDate As Date, ByVal mworkingdate As Date, ByVal mbranchcode As Short, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim SQL As String
        Dim oDataTable As New DataTable
        Dim objCallRep As New clsCallReport
        Dim mBranch As Integer
        ' Holds either DailyTransactions or MonthlyTransactions. It is spliced into every FROM
        ' clause, so all twelve blocks read the same table.
        Dim tablename As String
        Try
            ' A user at a non-head-office branch is always limited to their own branch, whatever
            ' Branchcode was passed. Only a head-office user can choose a branch. For example,
            ' with mbranchcode 12, mBranch becomes 12; with mbranchcode equal to HOBRANCHCODE and
            ' Branchcode 7, it becomes 7.
            If mbranchcode <> HOBRANCHCODE Then
                mBranch = mbranchcode
            Else
                mBranch = Branchcode
            End If
            ' The query is built only when template 9164 loads into objCallRep.m_Report. The same
            ' report object is later bound to data and returned.
            If objCallRep.GetReport(9164, CustomEnums.EnumClass.RptFileTypeEnum.rptFileCrdet, True) Then
                ' A report for the current working date reads DailyTransactions. Any other FDate,
                ' earlier or later, reads MonthlyTransactions. For example, FDate 05/03 with
                ' working date 06/03 uses MonthlyTransactions.
                If FDate = mworkingdate Then
                    tablename = "DailyTransactions"
                Else
                    tablename = "MonthlyTransactions"
                End If
                ' Block 1 takes crdr=1, Type=1 rows for glpl accounts of nature 5. Every block
                ' fills exactly one SUM column and its matching COUNT column and puts literal 0 in
                ' the other ten, so all union branches have the same fifteen columns in the same
                ' order. The shared filters are: a null Status is treated as 0 and must be 0,
                ' authorised=1, amount nonzero, and a null FriTransIndicator is treated as 0 and
                ' must be below 2. Currency is compared in upper case, and single quotes in
                ' currencycode are doubled so they cannot end the literal.
                SQL = " SELECT M.AcType as AccountType,M.acno,AM.Name,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,  " & _
                      " 0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,  " & _
                       " 0 AS vdrtrf    from " & tablename & "   M,Accounts AM ,glpl g   Where M.Acno=AM.Acno And M.AcType=AM.AcType " & _
                      " And  UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "'  and    TrnDate = '" & GetDateStringForSQL(FDate, False) & "' " & _
                    " and crdr=1 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND   M.Type=1 AND M.amount<>0 AND M.authorised=1  " & _
                     " and m.acno between " & OFACNo & " and " & OTACNo & "   AND " & GetIsNullForSQL() & "(M.FriTransIndicator,0)<2    and g.acno=m.acno and g.accountnature=5  "
                ' The branch condition is added before each block's GROUP BY, because SQL requires
                ' WHERE conditions ahead of grouping. When mBranch equals HOBRANCHCODE, it is left
                ' out and all branches are summed.
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Block 2 repeats block 1's crcash/vcrcash aggregation. It joins ConstituentBank
                ' instead of glpl and filters on the CFACNO..CTACNo range, with no accountnature
                ' condition. An account present in both sources and both ranges yields two rows.
                SQL = SQL & " GROUP BY  M.AcType,M.acno ,AM.Name  " & _
                    " Union all  " & _
                   " SELECT M.AcType as AccountType,M.acno,Am.Name,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,  " & _
                      " 0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,  " & _
                       " 0 AS vdrtrf    from " & tablename & "   M,Accounts AM ,ConstituentBank CB   Where M.Acno=AM.Acno And M.AcType=AM.AcType   " & _
                      " And  UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "'  and    TrnDate = '" & GetDateStringForSQL(FDate, False) & "' " & _
                    " and crdr=1 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND   M.Type=1 AND M.amount<>0 AND M.authorised=1  " & _
              " and m.acno between " & CFACNO & " and " & CTACNo & "   AND " & GetIsNullForSQL() & "(M.FriTransIndicator,0)<2   and cb.acno=m.acno  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Blocks 3 and 4 take crdr=2 with Type=2 into crclg and vcrclg. Block 3 is the
                ' glpl variant over OFACNo..OTACNo.
                SQL = SQL & " GROUP BY  M.AcType,M.acno ,AM.Name  " & _
                    " Union all  " & _
                    " SELECT M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,Sum(M.Amount) AS crclg,0 AS crtrf,0  " & _
                    " AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,  " & _
                    " 0 AS vdrclg,0 AS vdrtrf   " & _
                     " From " & tablename & "   M,Accounts AM,glpl g    Where M.Acno=AM.Acno   " & _
                     " And M.AcType=AM.AcType And  UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' And  " & _
                        " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and crdr=2  " & _
                        " AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type=2 AND M.amount<>0 AND M.authorised=1  " & _
                        " and m.acno between " & OFACNo & " and " & OTACNo & " " & _
                        " AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2   " & _
                        " and g.acno=m.acno and g.accountnature=5  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Block 4 is the ConstituentBank counterpart of block 3, filtered on
                ' CFACNO..CTACNo.
                SQL = SQL & " GROUP BY M.AcType ,M.acno ,AM.Name  " & _
                    " union all  " & _
                    " SELECT M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,Sum(M.Amount) AS crclg,0 AS crtrf,0  " & _
                    " AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,  " & _
                    " 0 AS vdrclg,0 AS vdrtrf   " & _
                     " From " & tablename & "   M,Accounts AM,ConstituentBank CB  " & _
                      "  Where M.Acno=AM.Acno   " & _
                     " And M.AcType=AM.AcType And  UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' And  " & _
                        " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and crdr=2  " & _
                        " AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type=2 AND M.amount<>0 AND M.authorised=1  " & _
                        " and m.acno between " & CFACNO & " and " & CTACNo & " " & _
                        "   AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2   " & _
                        " and cb.acno=m.acno  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Blocks 5 and 6 take crdr=3 with Type=3 into crtrf and vcrtrf. Block 5 is the
                ' glpl variant.
                SQL = SQL & " GROUP BY M.AcType ,M.acno ,AM.Name  " & _
                " Union All   " & _
                " Select M.AcType  As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,Sum(M.Amount) AS crtrf,0 AS drcash,  " & _
                    " 0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,  " & _
                    " 0 AS vdrclg,0 AS vdrtrf   " & _
                  " From " & tablename & "  M,Accounts AM ,glpl g   Where M.Acno=AM.Acno And M.AcType=AM.AcType   " & _
                    " And  UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' And      " & _
                    " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and crdr=3  AND " & GetIsNullForSQL() & "(M.Status,0)=0   " & _
                    " AND M.Type=3 AND M.amount<>0 AND M.authorised=1   " & _
                    " and m.acno between " & OFACNo & " and " & OTACNo & "   AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2  " & _
                    " and g.acno=m.acno and g.accountnature=5  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Block 6 is the ConstituentBank variant for crdr=3, Type=3.
                SQL = SQL & "  GROUP BY M.AcType ,M.acno ,AM.Name  " & _
                " Union All   " & _
                " Select M.AcType  As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,Sum(M.Amount) AS crtrf,0 AS drcash,  " & _
                    " 0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,  " & _
                    " 0 AS vdrclg,0 AS vdrtrf   " & _
                  " From " & tablename & "  M,Accounts AM ,ConstituentBank CB   Where M.Acno=AM.Acno And M.AcType=AM.AcType   " & _
                    " And  UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' And      " & _
                    " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and crdr=3  AND " & GetIsNullForSQL() & "(M.Status,0)=0   " & _
                    " AND M.Type=3 AND M.amount<>0 AND M.authorised=1   " & _
                    " and m.acno between " & CFACNO & " and " & CTACNo & "    AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2  " & _
                    " and cb.acno=m.acno  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Blocks 7 and 8 start the debit-side columns. crdr=4 with Type=1 goes into drcash
                ' and vdrcash, mirroring blocks 1 and 2 with Type 1. Block 7 is the glpl variant.
                SQL = SQL & "  GROUP BY M.AcType ,M.acno ,AM.Name  " & _
                " Union All   " & _
                " Select M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,0 AS crtrf,  " & _
                    " Sum(M.Amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,  " & _
                    " COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf   " & _
                  " From " & tablename & "  M,Accounts AM ,glpl g   Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & _
                        "    UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' And       " & _
                        " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and crdr=4 AND  " & GetIsNullForSQL() & "(m.Status,0)=0 AND   " & _
                        " M.Type=1 AND M.amount<>0 AND M.authorised=1  " & _
                        " and m.acno between " & OFACNo & " and " & OTACNo & "    AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2   " & _
                        " and g.acno=m.acno and g.accountnature=5  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Block 8 is the ConstituentBank variant for crdr=4.
                SQL = SQL & " GROUP BY M.AcType ,M.acno, AM.Name  " & _
                " Union All   " & _
                " Select M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,0 AS crtrf,  " & _
                    " Sum(M.Amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,  " & _
                    " COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf   " & _
                  " From " & tablename & "  M,Accounts AM ,ConstituentBank CB   Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & _
                        "     UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' And       " & _
                        " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and crdr=4 AND  " & GetIsNullForSQL() & "(m.Status,0)=0 AND   " & _
                        " M.Type=1 AND M.amount<>0 AND M.authorised=1  " & _
                        " and m.acno between " & CFACNO & " and " & CTACNo & "     AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2   " & _
                        " and cb.acno=m.acno  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Blocks 9 and 10 take crdr=5 with Type=2 into drclg and vdrclg, mirroring blocks
                ' 3 and 4. Block 9 is the glpl variant.
                SQL = SQL & " GROUP BY M.AcType ,M.acno, AM.Name  " & _
                " Union All   " & _
                " Select M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,Sum(M.Amount)  " & _
                   "  AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount)  " & _
                   "  AS vdrclg,0 AS vdrtrf   " & _
                 " From " & tablename & "  M,Accounts AM  ,glpl g   Where M.Acno=AM.Acno And M.AcType=AM.AcType And  " & _
                        "   UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' and " & _
                        " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'   " & _
                        " and crdr=5 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type=2 AND   " & _
                        " M.amount<>0 AND M.authorised=1  " & _
                        " and m.acno between " & OFACNo & " and " & OTACNo & "   AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2   " & _
                        " and g.acno=m.acno and g.accountnature=5  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Block 10 is the ConstituentBank variant for crdr=5.
                SQL = SQL & " GROUP BY M.AcType ,M.acno,AM.Name  " & _
                " Union All   " & _
                " Select M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,Sum(M.Amount)  " & _
                   "  AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount)  " & _
                   "  AS vdrclg,0 AS vdrtrf   " & _
                 " From " & tablename & "  M,Accounts AM   ,ConstituentBank CB   Where M.Acno=AM.Acno And M.AcType=AM.AcType And  " & _
                        "   UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' and " & _
                        " TrnDate = '" & GetDateStringForSQL(FDate, False) & "'   " & _
                        " and crdr=5 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type=2 AND   " & _
                        " M.amount<>0 AND M.authorised=1  " & _
                        " and m.acno between " & CFACNO & " and " & CTACNo & "     AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2   " & _
                        " and cb.acno=m.acno  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Blocks 11 and 12 take crdr=6 with Type=3 into drtrf and vdrtrf. The WHERE
                ' conditions appear in a different order here, but they are the same filters as
                ' the other blocks. Block 11 is the glpl variant.
                SQL = SQL & " GROUP BY M.AcType ,M.acno,AM.Name   " & _
                                " Union All   " & _
                                " Select M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,0 AS crtrf,  " & _
                                 " 0 AS drcash,0 AS drclg,Sum(M.Amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,  " & _
                                 " 0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) As vdrtrf   " & _
                                " From " & tablename & "  M,Accounts AM  ,glpl g   Where M.Acno=AM.Acno And M.AcType=AM.AcType And  " & _
                                "   TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' and  " & _
                                "   crdr=6 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type=3 AND   " & _
                                " M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2  " & _
                                " and m.acno between " & OFACNo & " and " & OTACNo & "  and g.acno=m.acno and g.accountnature=5  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If
                ' Block 12 is the last ConstituentBank variant, for crdr=6.
                SQL = SQL & "  GROUP BY M.AcType ,M.acno,AM.Name   " & _
                                " Union All   " & _
                                " Select M.AcType As AccountType,M.Acno,AM.Name,0 AS crcash,0 AS crclg,0 AS crtrf,  " & _
                                 " 0 AS drcash,0 AS drclg,Sum(M.Amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,  " & _
                                 " 0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) As vdrtrf   " & _
                                " From " & tablename & "  M,Accounts AM ,ConstituentBank CB   Where M.Acno=AM.Acno And M.AcType=AM.AcType And  " & _
                                "   TrnDate = '" & GetDateStringForSQL(FDate, False) & "'  and UPPER(AM.CurrencyCode) = '" & currencycode.ToUpper.Replace("'", "''") & "' and  " & _
                                "   crdr=6 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type=3 AND   " & _
                                " M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2  " & _
                                " and m.acno between " & CFACNO & " and " & CTACNo & "   and cb.acno=m.acno  "
                If mBranch <> HOBRANCHCODE Then
                    SQL = SQL & " And  M.BranchCode = " & mBranch & " "
                End If

                ' This closes the final block. No ORDER BY is applied, so row order depends on the
                ' database.
                SQL = SQL & "  GROUP BY M.AcType ,M.acno,AM.Name  "
            End If
            ' The complete SQL text is logged under the method name before it runs.
            AddToLog("GetDDSummary", SQL)
            ' One account can appear in up to twelve rows, one per block. For example, an account
            ' with three crdr=1 credits of 100 and one crdr=4 debit of 50 gives a row with crcash
            ' 300 and vcrcash 3, and another row with drcash 50 and vdrcash 1.
            oDataTable = OpenDataTable(SQL, "", True)
            ' With no matching rows, the method returns Nothing instead of an empty report. The
            ' caller must check blnData, or the result for Nothing, before displaying.
            If oDataTable.Rows.Count = 0 Then
                blnData = False
                GetDDSummary = Nothing
                Exit Function
            End If
            ' The whole union result is bound to the report's first table, so the template's field
            ' names must match the fifteen column aliases.
            objCallRep.m_Report.Database.Tables(0).SetDataSource(oDataTable)
            ' Header texts are set by object name in Areas(1).Sections(0). These names must match
            ' text objects in template 9164.
            DirectCast(objCallRep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtbk"), TextObject).Text = gStrRepHeader
            DirectCast(objCallRep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtuser"), TextObject).Text = "User ID : " & userid & "/" & terminalid
            ' The system date and time come from the local machine clock, not the banking working
            ' date.
            DirectCast(objCallRep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("Text14"), TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & TimeOfDay.ToString("HH:mm")
            ' The title shows mworkingdate, not FDate. A report run for an earlier date still
            ' displays the current working date.
            DirectCast(objCallRep.m_Report.ReportDefinition.Areas(1).Sections(0).ReportObjects("txtRepTitle"), TextObject).Text = " DD Summary Report Taken As on " & mworkingdate.ToString("dd/MM/yyyy")
            ' blnData is set to True only after the report has been bound and labelled. On every
            ' early or failing exit, it is either False or never set.
            blnData = True
            GetDDSummary = objCallRep.m_Report
        Catch ex As Exception
            ' The exception, method name and g_modName go to LANVOVEXError, and whatever it
            ' returns is thrown to the caller.
            Throw LANVOVEXError(ex, "GetDDSummary", g_modName, True)
        End Try
    End Function
End Class
