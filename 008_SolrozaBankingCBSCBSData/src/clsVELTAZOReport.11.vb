' Builds working data for a report on loan accounts and the securities pledged against them. A
' single private function creates a scratch table and fills it with one row per qualifying
' account, drawn from the account, customer, purpose, limit and loan-detail tables. It then walks
' those accounts and checks a fixed sequence of security tables, stopping at the first one that
' has rows for the account. That row is flattened into up to four labelled text fields, which are
' written back to the scratch table through a parameterized update. The scratch table is dropped
' at the end of the run.
Imports Solroza.Banking.CBS.Utils
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports System.Web
Imports System.Web.HttpContext

Partial Public Class clsVELTAZOReport
    Inherits clsCommon

    ''' <summary>
    ''' Accounts are chosen by two inclusive ranges: opening date between mFromDate and mToDate, and
    ''' account number between mFromAcno and mToAcno. Everything depends on the scratch table, so
    ''' the create, insert, per-account update and drop must run in that order.
    ''' </summary>
    Private Function CreateAdvSecDisc(ByRef blnData As Boolean, ByVal mFromAcno As Long, ByVal mToAcno As Long, ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strTitle As String) As ReportDocument
        Dim rptDocument As ReportDocument
        Dim sqlstr As String
        Dim objTab As DataTable = New DataTable
        Dim objTabSec As DataTable = New DataTable
        Dim objTabSub As DataTable = New DataTable
        Dim objTabMain As DataTable = New DataTable
        Dim tblName As String
        ' The table name is a fixed literal, so the CREATE that follows needs no table of this
        ' name to exist yet. The drop at the end is what lets a later run create it again.
        tblName = "tmpAdvSecDisc"
        Dim drwRow As DataRow
        ' When DBType is 2, plain column types (date, numeric) are used; any other value gets
        ' bracketed identifiers with datetime and money columns. Both layouts have the same
        ' seventeen columns, and the Sec1 to Sec4, Doc and Remark columns start out null.
        sqlstr = If(DBType = 2, "CREATE TABLE " & tblName & " (OpenDate date NULL,Name varchar(100) NULL, AcNo int NULL,Add1 varchar(50) NULL,Add2 varchar(50) NULL, Add3 varchar(50) NULL, Limit numeric(18,2) NULL,Purpose varchar(50) NULL,Rate numeric NULL,NoOfInst int NULL,InstAmount numeric NULL, Sec1 varchar(150) NULL,Sec2 varchar(100) NULL,Sec3 varchar(100) NULL,Sec4 varchar(100) NULL,Doc varchar(150) NULL,Remark varchar(150) NULL)", "CREATE TABLE [" & tblName & "] ([OpenDate] [datetime] NULL,[Name] [varchar] (100) NULL, [AcNo] [int] NULL, [Add1] [varchar] (50) NULL, [Add2] [varchar] (50) NULL, [Add3] [varchar] (50) NULL, [Limit] [money] NULL,[Purpose] [varchar] (50) NULL, [Rate] [money] NULL,[NoOfInst] [int] NULL,[InstAmount] [money] NULL, [Sec1] [varchar] (150) NULL,[Sec2] [varchar] (100) NULL,[Sec3] [varchar] (100) NULL,[Sec4] [varchar] (100) NULL, [Doc] [varchar] (150) NULL,[Remark] [varchar] (150) NULL)")
        ExecuteQuery(sqlstr, True, 180)
        Dim strPro As String
        Dim strval As String
        Dim strMrkval As String
        Dim str4 As String
        ' The insert fills only the account and loan columns; Sec1 to Sec4 are filled later, one
        ' account at a time. Limit comes from a correlated subquery that sums every limit row of
        ' the account, so it stays null when the account has none. Purpose and LoanDetails are
        ' outer joins, so a missing purpose or loan detail leaves nulls instead of dropping the
        ' account. An account with several LoanDetails rows produces one scratch row per detail
        ' row. Accounts with Status 9 are left out.
        sqlstr = " insert into " & tblName & " (OpenDate,Name,AcNo,Add1,Add2,Add3,Limit,Purpose,Rate,NoOfInst,InstAmount) " _
                    & " Select a.opendate ,c.Name ,a.ACNO ,c.rAdd1 ,c.rAdd2 ,c.rAdd3 , " _
                    & " (Select Sum(l.Limit) from limit l Where l.ACno = a.ACNO Group By l.AcNo ) as Limit , " _
                    & " p.descr as PurPose ,a.IntrateDr ,l.NumberOfInst ,l.InstallmentAmount " _
                    & " from AccountMaster a inner join Customer c on a.custno = c.code  Left Outer Join Purpose p On a.Purpose = p.code" _
                    & " Left Outer join LoanDetails l on l.acno = a.acno " _
                    & " Where  a.Status <> 9  And a.OpenDate Between '" & GetDateStringForSQL(mFromDate, False) & "' And '" & GetDateStringForSQL(mToDate, False) & "' And a.Acno Between " & mFromAcno & " And " & mToAcno & "  Order by a.OpenDate "
        ExecuteQuery(sqlstr, True, 180)
        ' The account numbers are read back from the scratch table, so the loop covers exactly the
        ' rows just inserted. An account that appears twice is processed twice and gets the same
        ' values both times.
        sqlstr = "Select AcNo From " & tblName
        objTab = OpenDataTable(sqlstr, objTab, "", True)
        For Each drwRow In objTab.Rows
            ' The four fields are cleared for each account, so text from the previous account
            ' never carries over. If no security table matches, empty strings are written. Only
            ' some branches set the fourth field; all others leave it empty.
            strPro = ""
            strval = ""
            strMrkval = ""
            str4 = ""
            ' Premises security is checked first. Only row 0 of the first table that returns rows
            ' is used, so later tables are never read for that account. If an account has several
            ' securities of one kind, only the first row is shown.
            sqlstr = "Select ProNoteNo,TotalVAlue,MarketValue From PREMISESSECURITY Where ACno = " & drwRow("AcNo")
            objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
            If objTabSec.Rows.Count > 0 Then
                ' Each value is passed through IsDBNull, so a null column prints as its label
                ' followed by nothing. For example, a null ProNoteNo gives "Pro No= ".
                strPro = "Pro No= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0))
                strval = "Tot Val.= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                strMrkval = "Mrk Val.= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
            Else
                ' Consumer-loan security is the second choice. Its item nature and total value
                ' share the first field, and the bill number and bill date go into the next two.
                sqlstr = "Select ItemNature,BillNo,BillDate,TotalValue From ConsumerLoanSecurity Where ACno = " & drwRow("AcNo")
                objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                If objTabSec.Rows.Count > 0 Then
                    strPro = "Item Nat.= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "- Total Value = " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                    strval = "Bill No = " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                    strMrkval = "Bill Date= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                Else
                    ' Gold security is the third choice. Its labels come from ColumnName, so the
                    ' printed text is whatever column name the provider reports; renaming a column
                    ' in this SELECT changes the report text.
                    sqlstr = "Select Description,Qty,GrossWeight,Netweight,MArketVAlue,TotalVAlue From GOLDSECURITY Where ACno = " & drwRow("AcNo")
                    objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                    If objTabSec.Rows.Count > 0 Then
                        strPro = objTabSec.Columns(0).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0))
                        ' Quantity and gross weight share the second field. Net weight, at column
                        ' index 3, is selected but not printed.
                        strval = objTabSec.Columns(1).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1)) & "-" & objTabSec.Columns(2).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                        ' Columns 4 and 5 (market value and total value) are joined with a hyphen
                        ' in the third field.
                        strMrkval = objTabSec.Columns(4).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4)) & "-" & objTabSec.Columns(5).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(5)), "", objTabSec.Rows(0).Item(5))
                    Else
                        ' Government certificate security is the fourth choice. It is the first
                        ' branch in this chain that fills the fourth field, with the maturity
                        ' amount.
                        sqlstr = "Select CertificateNo,Type,InterestRate,Amount,MaturityAmount from GovtCertSecurity Where ACno = " & drwRow("AcNo")
                        objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                        If objTabSec.Rows.Count > 0 Then
                            strPro = "Certi. No= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0))
                            strval = objTabSec.Columns(1).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1)) & "-" & "Int. Rate= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                            strMrkval = objTabSec.Columns(3).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                            str4 = "Mat. Amount= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                        Else
                            ' Post office security is the fifth choice. AreaName (index 2) and the
                            ' second MaturityDate (index 7) are selected but not read; the dates
                            ' printed come from indexes 4 and 5.
                            sqlstr = "select CertificateNo,PoName,AreaName,DepositAmount,DepositDate,MaturityDate,MaturityAmount,MaturityDate from PostOfficeSecurity Where ACno = " & drwRow("AcNo")
                            objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                            If objTabSec.Rows.Count > 0 Then
                                strPro = "Certi. No= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "-" & objTabSec.Columns(1).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                ' The deposit amount and deposit date are paired in the second
                                ' field. The maturity amount and maturity date are paired in the
                                ' third.
                                strval = "Dep. Amt= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3)) & "- Date= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                strMrkval = "Mat. Amt= " & IIf(IsDBNull(objTabSec.Rows(0).Item(6)), "", objTabSec.Rows(0).Item(6)) & "- Date= " & IIf(IsDBNull(objTabSec.Rows(0).Item(5)), "", objTabSec.Rows(0).Item(5))
                            Else
                                ' Bond security is the sixth choice. The join to scriptmaster
                                ' supplies the company name, aliased Company, so its printed label
                                ' reads "Company= ".
                                sqlstr = "Select s.name as Company,b.CertificateNo, NoOfBonds, BondDate,BondAmount,MaturityDate,MaturityAmount from BONDSECURITY b Inner join scriptmaster s On b.CompanyCode = s.code  Where ACno = " & drwRow("Acno")
                                objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                If objTabSec.Rows.Count > 0 Then
                                    strPro = objTabSec.Columns(0).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0))
                                    strval = "Cert. No= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1)) & "- " & objTabSec.Columns(2).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                                    ' The deposit field shows BondAmount (index 4) and BondDate
                                    ' (index 3), so the indexes run in the opposite order to the
                                    ' columns in the SELECT.
                                    strMrkval = "Dep. Amt= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4)) & "- Date= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                                    str4 = "Mat. Amt= " & IIf(IsDBNull(objTabSec.Rows(0).Item(6)), "", objTabSec.Rows(0).Item(6)) & "- Date= " & IIf(IsDBNull(objTabSec.Rows(0).Item(5)), "", objTabSec.Rows(0).Item(5))
                                Else
                                    ' Share security is the seventh choice. ShareType decides
                                    ' which columns are printed.
                                    sqlstr = "Select s.name as Company,b.CertificateNo, NoOfShares, IssueDate,b.MarketValue,b.DPID,b.DPNAME,b.ClientID,LienDate,b.ShareType  from SHARESECURITY b Inner join scriptmaster s On b.CompanyCode = s.code Where ACno = " & drwRow("Acno")
                                    objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                    If objTabSec.Rows.Count > 0 Then
                                        strPro = objTabSec.Columns(0).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0))
                                        ' ShareType 1 prints the certificate number, share count
                                        ' and issue date. Any other value prints the depository
                                        ' and client IDs instead.
                                        If CDbl(objTabSec.Rows(0).Item("ShareType")) = 1 Then
                                            strval = "Cert. No= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1)) & " - " & objTabSec.Columns(2).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                                            strMrkval = objTabSec.Columns(3).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                                            ' Both ShareType paths put MarketValue (index 4) in
                                            ' the fourth field.
                                            str4 = objTabSec.Columns(4).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                        Else

                                            strval = "DP = " & IIf(IsDBNull(objTabSec.Rows(0).Item("DPID")), "", objTabSec.Rows(0).Item("DPID")) & " - " & IIf(IsDBNull(objTabSec.Rows(0).Item("DPNAME")), "", objTabSec.Rows(0).Item("DPNAME"))
                                            strMrkval = "Client ID = " & IIf(IsDBNull(objTabSec.Rows(0).Item("ClientID")), "", objTabSec.Rows(0).Item("ClientID"))
                                            str4 = objTabSec.Columns(4).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                        End If
                                    Else
                                        ' Vehicle security is the eighth choice. Amount (index 5)
                                        ' is selected but not printed; the valuation amount is
                                        ' shown instead.
                                        sqlstr = "Select Type,MAke,MfgYear,RegistrationNumber,ChasisNumber,Amount,SellerName,ValuationAmount from VehicleSecurity Where ACno = " & drwRow("Acno")
                                        objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                        If objTabSec.Rows.Count > 0 Then
                                            ' Type, make and manufacturing year are combined as
                                            ' type/make(year) with no labels. A null part just
                                            ' leaves its slot empty between the separators.
                                            strPro = IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "/" & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1)) & "(" & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2)) & ")"
                                            strval = "Reg.No= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3)) & "- Chas. NO= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                            strMrkval = "Val. Amt= " & IIf(IsDBNull(objTabSec.Rows(0).Item(7)), "", objTabSec.Rows(0).Item(7))
                                            ' The seller name is printed under the label "Dealer=
                                            ' ".
                                            str4 = "Dealer= " & IIf(IsDBNull(objTabSec.Rows(0).Item(6)), "", objTabSec.Rows(0).Item(6))
                                        Else
                                            ' Agricultural crop security is the ninth choice.
                                            ' Season and crop name share the first field, and unit
                                            ' and crop value share the third.
                                            sqlstr = "SElect Season,CropName,CultivatedArea,ProducedAcer,Unit,CropValue from AGRCROPSECURITY Where ACno = " & drwRow("Acno")
                                            objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                            If objTabSec.Rows.Count > 0 Then
                                                strPro = objTabSec.Columns(0).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "-" & objTabSec.Columns(1).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                                strval = "Cul.Area= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2)) & "- Acer= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                                                strMrkval = objTabSec.Columns(4).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4)) & "-" & objTabSec.Columns(5).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(5)), "", objTabSec.Rows(0).Item(5))
                                            Else
                                                ' Farm machinery security is the tenth choice. Its
                                                ' six columns are printed in pairs across the first
                                                ' three fields.
                                                sqlstr = "Select MachName,Description,EsitCost,LandArea,AnnualUsage,MachValue From AGRFARMMACHSEC Where ACno = " & drwRow("Acno")
                                                objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                                If objTabSec.Rows.Count > 0 Then
                                                    strPro = objTabSec.Columns(0).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "- Desc= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                                    strval = objTabSec.Columns(2).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2)) & "-" & objTabSec.Columns(3).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                                                    strMrkval = objTabSec.Columns(4).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4)) & "-" & objTabSec.Columns(5).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(5)), "", objTabSec.Rows(0).Item(5))
                                                Else
                                                    ' Fisheries security is the eleventh choice. The
                                                    ' item's description is appended without a label
                                                    ' after the labelled item value.
                                                    sqlstr = "Select Item,Description,Area,Qty,ItemValue From AGRFISHERIESSEC Where ACno = " & drwRow("Acno")
                                                    objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                                    If objTabSec.Rows.Count > 0 Then
                                                        strPro = objTabSec.Columns(0).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "-" & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                                        strval = objTabSec.Columns(2).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2)) & "-" & objTabSec.Columns(3).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3))
                                                        strMrkval = objTabSec.Columns(4).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                                    Else
                                                        ' Agricultural land security is the twelfth choice.
                                                        ' The first field pairs the owner with the column
                                                        ' labelled revNo, and the third pairs land value
                                                        ' with area.
                                                        sqlstr = "Select OwnerName,Address,revNo,LandValue,Area from AGRLANDSECURITY Where ACno = " & drwRow("Acno")
                                                        objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                                        If objTabSec.Rows.Count > 0 Then
                                                            strPro = "Qwner= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "-" & objTabSec.Columns(2).ColumnName & "=" & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                                                            strval = "Add= " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                                            strMrkval = "Val.= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3)) & "-" & objTabSec.Columns(4).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                                        Else
                                                            ' Livestock security is the thirteenth choice. Name
                                                            ' and class are joined with "/" under the Name
                                                            ' label.
                                                            sqlstr = "Select Name,Class,Breed,Qty,LiveStkValue from AGRLIVESTOCKSECURITY  Where ACno = " & drwRow("Acno")
                                                            objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                                            If objTabSec.Rows.Count > 0 Then
                                                                strPro = objTabSec.Columns(0).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0)) & "/" & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                                                strval = objTabSec.Columns(2).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                                                                strMrkval = objTabSec.Columns(3).ColumnName & "= " & IIf(IsDBNull(objTabSec.Rows(0).Item(3)), "", objTabSec.Rows(0).Item(3)) & "-" & "Val= " & IIf(IsDBNull(objTabSec.Rows(0).Item(4)), "", objTabSec.Rows(0).Item(4))
                                                            Else
                                                                ' Normal security is the last choice. If it also has
                                                                ' no rows, all four fields stay empty for this
                                                                ' account.
                                                                sqlstr = "Select Amount,Description,Remarks From NORMALSECURITY Where ACno = " & drwRow("Acno")
                                                                objTabSec = OpenDataTable(sqlstr, objTabSec, "", True)
                                                                If objTabSec.Rows.Count > 0 Then
                                                                    ' The description is printed first and the amount
                                                                    ' second, which is the reverse of the SELECT order.
                                                                    strPro = objTabSec.Columns(1).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(1)), "", objTabSec.Rows(0).Item(1))
                                                                    strval = objTabSec.Columns(0).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(0)), "", objTabSec.Rows(0).Item(0))
                                                                    strMrkval = objTabSec.Columns(2).ColumnName & " = " & IIf(IsDBNull(objTabSec.Rows(0).Item(2)), "", objTabSec.Rows(0).Item(2))
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' The parameter prefix is ":" when DBType is the Oracle enum member and "@" otherwise.
            ' It is used both in the SQL text and in every parameter name, so the two must stay in
            ' step.
            Dim m As String = If(DBType = DataBaseTypeEnum.ORACLE, ":", "@")
            ' A new parameterized command is built for each account. The formatted text is sent as
            ' parameter values rather than pasted into the SQL, so quotes inside security
            ' descriptions do not break the statement.
            Dim cmdSec As Common.DbCommand = GetDataCommand("Update " & tblName & " Set Sec1 = " & m & "Sec1, Sec2 = " & m & "Sec2, Sec3 = " & m & "Sec3, Sec4 = " & m & "Sec4 Where AcNo = " & m & "AcNo")
            cmdSec.Parameters.Add(GetDBParameter(cmdSec, m & "Sec1", Data.DbType.String, strPro))
            cmdSec.Parameters.Add(GetDBParameter(cmdSec, m & "Sec2", Data.DbType.String, strval))
            cmdSec.Parameters.Add(GetDBParameter(cmdSec, m & "Sec3", Data.DbType.String, strMrkval))
            cmdSec.Parameters.Add(GetDBParameter(cmdSec, m & "Sec4", Data.DbType.String, str4))
            ' AcNo is bound as Int32 to match the int column. Every scratch row with this account
            ' number is updated, including duplicates that came from the LoanDetails join.
            cmdSec.Parameters.Add(GetDBParameter(cmdSec, m & "AcNo", Data.DbType.Int32, drwRow("AcNo")))
            ExecuteCommand(cmdSec, True)
        Next
        ' Because the table name is a non-empty literal, the length test always passes, and
        ' DropTableExist runs once after all accounts are updated.
        If tblName.Trim.Length <> 0 Then DropTableExist(tblName, True)
        Return rptDocument
    End Function
End Class
