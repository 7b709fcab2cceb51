' Builds a cash book for one date across a range of branches. Authorised transactions are summed
' per account and branch into six amount columns chosen by the crdr code, with a count column
' beside each. The rows are returned, while the cash credit and debit totals and an opening
' balance go back through ByRef parameters. The work runs through two staging tables: the first is
' filled by a twelve-way UNION ALL, and the second folds those rows into one row per account and
' branch with side totals. SQL Server and Oracle get separate statements for creating the tables,
' and both tables are dropped or released once the figures have been read.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums

Partial Public Class dBranchDayEnd
    Inherits DataCommon

    ''' <summary>
    ''' Returns the second-stage rows ordered by acno. rpTotalCrCash, rpTotalDrCash and rpOpeningBal
    ''' are written only when their queries return a row, so callers should set them first. pBrCode
    ''' and pSBrcode give the branch range; an empty pCurrencyCode applies no currency filter.
    ''' </summary>
    Public Function GetCashBookRsMltiBr(ByVal pDate As Date, ByRef rpOpeningBal As Decimal, ByRef rpTotalCrCash As Decimal, ByRef rpTotalDrCash As Decimal, Optional pBrCode As Object = Nothing, Optional ByVal pCurrencyCode As String = "", Optional ByVal pSBrcode As Integer = 0) As DataTable
        Dim vSQL As String
        Dim vBranch As String
        ' tblDayTrans receives one row per account, branch and crdr code; tblDayTrans2 receives
        ' those rows summed per account and branch.
        Dim tblDayTrans As String = ""
        Dim tblDayTrans2 As String = ""
        Dim vTrnTable As String
        ' Stays Nothing until the final ordered query fills it, and it is the method's return
        ' value.
        Dim rsDayTrans As DataTable = Nothing
        Dim rsDayTrans2 As DataTable
        Dim vCurrencyCode As Object
        Dim vBrDate As Date
        Dim vRelatedTableName As String
        Dim ObjBal As dBalances
        Try
            vSQL = ""
            ' The GL account number whose opening balance is reported; it stays 0 if no
            ' AccountType row matches.
            Dim vEndAcno As Double = 0
            ' On SQL Server the names start with #, so they are session temporary tables, with the
            ' current time down to the second as suffix, e.g. #CB1 followed by twelve digits. On
            ' Oracle they are ordinary tables named from the first 20 hex characters of a new
            ' GUID, upper-cased, so the names are 23 characters long.
            If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                tblDayTrans = "#CB1" + Now.ToString("ddMMyyhhmmss")
                tblDayTrans2 = "#CB2" + Now.ToString("ddMMyyhhmmss")
            Else
                Dim vTblSuffix As String = System.Guid.NewGuid().ToString("N").Substring(0, 20).ToUpper()
                tblDayTrans = "CB1" + vTblSuffix
                tblDayTrans2 = "CB2" + vTblSuffix
            End If

            ' rsDayTrans2 is reused in turn for the cash totals, the GL account lookup and the
            ' opening balance read.
            rsDayTrans2 = New DataTable
            ' Any table left under the same name is dropped first, so the CREATE TABLE or SELECT
            ' INTO below cannot fail on an existing object.
            DropTableExist(tblDayTrans, True)
            DropTableExist(tblDayTrans2, True)


            ' The working date of the given branch decides which transaction table is read; with
            ' no branch the lookup uses code 9999.
            If Not IsNothing(pBrCode) Then
                vBrDate = GetWorkingDate(pBrCode)
            Else
                vBrDate = GetWorkingDate(9999)
            End If

            If IsDBNull(vBrDate) = False Then
                Dim vDate1 As String
                ' The date literal is formatted with the database date pattern and the US culture,
                ' so the text does not depend on the machine's locale. The trailing "and" lets the
                ' crdr condition follow directly.
                vDate1 = " TrnDate = '" & pDate.ToString(SQLDATEFORMAT(False), usCulture) & "' and"

                ' Each filter fragment ends in "And ", so the fragments chain in front of the
                ' fixed conditions, and an empty fragment simply drops that filter. Example:
                ' pBrCode 3 and pSBrcode 7 give " M.BranchCode between 3 And  7  And ". With
                ' pSBrcode left at 0 and a positive pBrCode, the BETWEEN range is empty and no
                ' rows match.
                If IsNothing(pBrCode) Then
                    vBranch = ""
                ElseIf pBrCode = 9999 And pSBrcode = 9999 Then
                    ' When both codes are 9999, every branch except 9999 is included.
                    vBranch = " M.BranchCode <> 9999 And "
                Else
                    vBranch = " M.BranchCode between " & pBrCode & " And  " & pSBrcode & "  And "
                End If


                If pCurrencyCode = "" Then
                    vCurrencyCode = ""
                    vRelatedTableName = ""
                Else
                    ' The code is compared in upper case, and single quotes are doubled so the
                    ' literal stays closed. Example: "usd" becomes UPPER(AM.CurrencyCode) = 'USD'
                    ' And.
                    vCurrencyCode = " UPPER(AM.CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "' And "
                End If

                'Table DailyTransactions includes transactions of both Friday and Saturday.
                If vBrDate <> pDate Then
                    vTrnTable = "MonthlyTransactions "
                    ' A date other than the branch working date reads the month table named by
                    ' GetTrnMonthTableName. The trailing space matters here and at
                    ' DailyTransactions, because several SELECTs below append "M" directly after
                    ' vTrnTable.
                    vTrnTable = GetTrnMonthTableName(pDate, True) + " "


                Else
                    vTrnTable = "DailyTransactions "

                End If

                ' This first block covers AcType 1 only, grouped by each account's own number.
                ' Every SELECT in the union puts SUM(amount) in exactly one of crcash, crclg,
                ' crtrf, drcash, drclg and drtrf, for crdr 1 to 6 in that order, and COUNT(amount)
                ' in the matching v column, with zeros elsewhere, so all parts share one column
                ' list. Common filters are: Status 0 (null taken as 0), Type above 0 and below 26,
                ' non-zero amount, authorised = 1, FriTransIndicator below 2 (null taken as 0),
                ' and the branch joined to BranchMaster for its name.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' Oracle opens with CREATE TABLE ... AS SELECT, so the whole union appended
                    ' below becomes the table's content.
                    vSQL += "Create Table " + tblDayTrans + " as SELECT  M.AcType as AccountType,M.acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf," _
                        & "0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name from " & vTrnTable & " M,Accounts AM ,BranchMaster b" _
                        & " Where M.Acno=AM.Acno And M.AcType=AM.AcType And " _
                        & vBranch & vCurrencyCode & vDate1 & " crdr=1 AND M.AcType =1 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 " _
                        & "AND nvl(M.FriTransIndicator,0)<2" _
                        & " and b.code = m.BranchCode" _
                        & " GROUP BY M.AcType,M.acno,M.BranchCode ,b.name"
                ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' SQL Server puts INTO in the first SELECT of the union, which is where it
                    ' must sit for the whole UNION ALL result to land in the # table.
                    vSQL += "SELECT  M.AcType as AccountType,M.acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf," _
                        & "0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name   into [dbo].[" & tblDayTrans & "] from " & vTrnTable & " M,Accounts AM ,BranchMaster b" _
                        & " Where M.Acno=AM.Acno And M.AcType=AM.AcType And " _
                        & vBranch & vCurrencyCode & vDate1 & " crdr=1 AND M.AcType =1 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1" _
                        & " AND isnull(M.FriTransIndicator,0)<2" _
                        & " and b.code = m.BranchCode  " _
                        & "  GROUP BY  M.AcType,M.acno,M.BranchCode ,b.name  "
                End If
                ' These are the other five crdr codes for AcType 1. GetIsNullForSQL supplies the
                ' null-substitution function, so one text serves both databases. The string ends
                ' with Union All so the AcType above 1 block can follow.
                vSQL += " Union All " _
                    & "SELECT M.AcType As AccountType,M.Acno,0 AS crcash,Sum(M.Amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,Accounts AM ,BranchMaster b Where M.Acno=AM.Acno And M.AcType=AM.AcType And " _
                    & vBranch & vCurrencyCode & vDate1 & " crdr=2 AND M.AcType =1 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 and b.code = m.BranchCode  " _
                    & "  GROUP BY M.AcType ,M.acno,M.BranchCode ,b.name  " _
                    & " Union All " _
                    & "Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,Sum(M.Amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & "M,Accounts AM ,BranchMaster b Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & vBranch & vCurrencyCode & vDate1 & " crdr=3 AND M.AcType =1 AND " & GetIsNullForSQL() & "(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 and b.code = m.BranchCode  " _
                    & "  GROUP BY M.AcType ,M.acno,M.BranchCode ,b.name  " _
                    & " Union All " _
                    & "Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,Sum(M.Amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & "M,Accounts AM ,BranchMaster b Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & vBranch & vCurrencyCode & vDate1 & " crdr=4 AND M.AcType =1 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 and b.code = m.BranchCode  " _
                    & "  GROUP BY M.AcType ,M.acno,M.BranchCode  ,b.name  " _
                    & " Union All " _
                    & "Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,Sum(M.Amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name  From " & vTrnTable & "M,Accounts AM ,BranchMaster b Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & vBranch & vCurrencyCode & vDate1 & " crdr=5 AND M.AcType =1 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2 and b.code = m.BranchCode  " _
                    & "  GROUP BY M.AcType ,M.acno,M.BranchCode ,b.name " _
                    & " Union All " _
                    & "Select M.AcType As AccountType,M.Acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,Sum(M.Amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) As vdrtrf ,M.BranchCode ,b.Name  From " & vTrnTable & "M,Accounts AM ,BranchMaster b Where M.Acno=AM.Acno And M.AcType=AM.AcType And " & vBranch & vDate1 & vCurrencyCode & " crdr=6 AND M.AcType =1 AND " & GetIsNullForSQL() & "(m.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.authorised=1 AND " & GetIsNullForSQL() & "(FriTransIndicator,0)<2  and b.code = m.BranchCode  " _
                    & "  GROUP BY M.AcType ,M.acno,M.BranchCode ,b.name " _
                    & " Union All "

                ' For AcType above 1, rows are grouped by the account type's GLAccountNumber
                ' instead of the account number, so all accounts of one type in a branch collapse
                ' onto one acno. AccountType is matched on code and also on currency code against
                ' both the account and the transaction, so a transaction joins only the type row
                ' for its own currency.
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    vSQL += "Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf," _
                        & "0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name  From " & vTrnTable & " M ,AccountType a,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and am.currencycode=a.currencycode" _
                        & " and m.currencycode=a.currencycode" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=1" _
                        & " AND IsNull(M.Status,0)=0" _
                        & " AND M.Type>0" _
                        & " AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1" _
                        & " AND isnull(FriTransIndicator,0)<2" _
                        & " and b.code = m.BranchCode     " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and am.currencycode=a.currencycode" _
                        & " and m.currencycode=a.currencycode" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=2 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and am.currencycode=a.currencycode" _
                        & " and m.currencycode=a.currencycode" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=3 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2  and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf  ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and am.currencycode=a.currencycode" _
                        & " and m.currencycode=a.currencycode" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=4 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and am.currencycode=a.currencycode" _
                        & " and m.currencycode=a.currencycode" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=5 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND isnull(FriTransIndicator,0)<2 and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM  ,BranchMaster b " _
                        & "where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype and am.actype=a.code" _
                        & " and am.currencycode=a.currencycode " _
                        & "and m.currencycode=a.currencycode " _
                        & "and M.AcType =a.code" _
                        & " and " & vBranch & vCurrencyCode & vDate1 & " crdr=6 AND IsNull(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1" _
                        & " AND isnull(FriTransIndicator,0)<2 and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name "
                    ExecuteQuery(vSQL, False, 180)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ' The Oracle version is the same as the SQL Server one, except that it
                    ' compares currency codes in upper case on both sides and uses nvl for nulls.
                    vSQL += "Select M.AcType as AccountType,A.GLAccountNumber AS acno,SUM(M.amount) AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,COUNT(M.amount) AS vcrcash,0 AS vcrclg,0 AS vcrtrf," _
                        & "0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name  From " & vTrnTable & " M ,AccountType a,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and UPPER(am.currencycode)=UPPER(a.currencycode)" _
                        & " and UPPER(m.currencycode)=UPPER(a.currencycode)" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=1" _
                        & " AND nvl(M.Status,0)=0" _
                        & " AND M.Type>0" _
                        & " AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1" _
                        & " AND nvl(FriTransIndicator,0)<2" _
                        & " and b.code = m.BranchCode     " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,SUM(M.amount) AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,COUNT(M.amount) AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and UPPER(am.currencycode)=UPPER(a.currencycode)" _
                        & " and UPPER(m.currencycode)=UPPER(a.currencycode)" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=2 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND nvl(FriTransIndicator,0)<2  and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,SUM(M.amount) AS crtrf,0 AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,COUNT(M.amount) AS vcrtrf,0 AS vdrcash,0 AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and UPPER(am.currencycode)=UPPER(a.currencycode)" _
                        & " and UPPER(m.currencycode)=UPPER(a.currencycode)" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=3 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND nvl(FriTransIndicator,0)<2  and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,SUM(M.amount) AS drcash,0 AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,COUNT(M.amount) AS vdrcash,0 AS vdrclg,0 AS vdrtrf  ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and UPPER(am.currencycode)=UPPER(a.currencycode)" _
                        & " and UPPER(m.currencycode)=UPPER(a.currencycode)" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=4 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,SUM(M.amount) AS drclg,0 AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,COUNT(M.amount) AS vdrclg,0 AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM ,BranchMaster b" _
                        & " where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype" _
                        & " and am.actype=a.code" _
                        & " and UPPER(am.currencycode)=UPPER(a.currencycode)" _
                        & " and UPPER(m.currencycode)=UPPER(a.currencycode)" _
                        & " and M.AcType =a.code and " & vBranch & vCurrencyCode & vDate1 & " crdr=5 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1 AND nvl(FriTransIndicator,0)<2 and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name " _
                        & " Union All " _
                        & "Select M.AcType as AccountType,A.GLAccountNumber AS acno,0 AS crcash,0 AS crclg,0 AS crtrf,0 AS drcash,0 AS drclg,SUM(M.amount) AS drtrf,0 AS vcrcash,0 AS vcrclg,0 AS vcrtrf,0 AS vdrcash,0 AS vdrclg,COUNT(M.amount) AS vdrtrf ,M.BranchCode ,b.Name From " & vTrnTable & " M,AccountType a ,Accounts AM  ,BranchMaster b " _
                        & "where M.Acno=AM.Acno" _
                        & " and m.actype=am.actype and am.actype=a.code" _
                        & " and UPPER(am.currencycode)=UPPER(a.currencycode) " _
                        & "and UPPER(m.currencycode)=UPPER(a.currencycode) " _
                        & "and M.AcType =a.code" _
                        & " and " & vBranch & vCurrencyCode & vDate1 & " crdr=6 AND nvl(M.Status,0)=0 AND M.Type>0 AND M.Type<26 AND M.amount<>0 AND M.AcType>1 AND M.authorised=1" _
                        & " AND nvl(FriTransIndicator,0)<2 and b.code = m.BranchCode    " _
                        & " GROUP BY  M.AcType,A.GLAccountNumber,M.BranchCode ,b.name "
                    ExecuteQuery(vSQL, True, 180)
                End If

                ' In the second stage, the first-stage rows are summed per acno and branch. crtot,
                ' drtot, vcrtot and vdrtot add the three columns on each side. The left outer join
                ' to Accounts keeps GL numbers with no Accounts row, leaving Name null, and the
                ' branch name comes out as BankName.
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    ' Example: account 101 in branch 2 has crdr=1 amounts of 500 and 300 and one
                    ' crdr=4 amount of 200. The first stage gives two rows, (crcash 800, vcrcash
                    ' 2) and (drcash 200, vdrcash 1). This query folds them into one row with
                    ' crtot 800, drtot 200, vcrtot 2 and vdrtot 1.
                    vSQL = "SELECT cb.acno,a.Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg,SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash,SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf," _
                        & " SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot,SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot,SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf," _
                        & "SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot, cb.BranchCode,b.Name as BankName  Into " + tblDayTrans2 + " FROM " & tblDayTrans & " cb left outer JOIN Accounts a ON cb.acno=a.acno  ,BranchMaster b where cb.BranchCode = b.code GROUP BY cb.acno,a.Name,cb.BranchCode ,b.Name"
                    ExecuteQuery(vSQL, False, 180)
                ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    vSQL = " Create Table " & tblDayTrans2 & " As SELECT cb.acno,a.Name,SUM(cb.crcash) AS crcash,SUM(cb.crclg) AS crclg,SUM(cb.crtrf) AS crtrf,SUM (cb.crtrf)+SUM(cb.crclg)+SUM(cb.crcash) AS crtot,SUM(cb.drcash) AS drcash,SUM(cb.drclg) AS drclg,SUM(cb.drtrf) AS drtrf," _
                        & " SUM (cb.drtrf)+SUM(cb.drclg)+SUM(cb.drcash) AS drtot,SUM(cb.vcrcash) AS vcrcash,SUM(cb.vcrclg) AS vcrclg,SUM(cb.vcrtrf) AS vcrtrf,SUM (cb.vcrcash)+SUM(cb.vcrclg)+SUM(cb.vcrtrf) AS vcrtot,SUM(cb.vdrcash) AS vdrcash,SUM(cb.vdrclg) AS vdrclg,SUM(cb.vdrtrf) AS vdrtrf," _
                        & "SUM (cb.vdrcash)+SUM(cb.vdrclg)+SUM(cb.vdrtrf) AS vdrtot, cb.BranchCode,b.Name as BankName  FROM " & tblDayTrans & " cb left outer JOIN Accounts a ON cb.acno=a.acno  ,BranchMaster b where cb.BranchCode = b.code GROUP BY cb.acno,a.Name,cb.BranchCode ,b.Name"
                    ExecuteQuery(vSQL, True, 180)
                End If
                ' The rows come back sorted by acno. The same table then gives the totals,
                ' counting only the cash columns and not clearing or transfer. Nulls become 0, so
                ' an empty table yields a row of 0 and 0.
                vSQL = "Select * from " & tblDayTrans2 & " Order by acno"
                If DBType = EnumClass.DataBaseTypeEnum.SQLServer Then
                    rsDayTrans = OpenDataTable(vSQL, TableName, False)
                    vSQL = "Select " & GetIsNullForSQL() & "(sum(crcash),0) as cr," & GetIsNullForSQL() & "(sum(drcash),0) as dr from " & tblDayTrans2
                    rsDayTrans2 = OpenDataTable(vSQL, TableName, False)
                Else
                    rsDayTrans = OpenDataTable(vSQL, TableName, True)
                    vSQL = "Select " & GetIsNullForSQL() & "(sum(crcash),0) as cr," & GetIsNullForSQL() & "(sum(drcash),0) as dr from " & tblDayTrans2
                    rsDayTrans2 = OpenDataTable(vSQL, TableName, True)
                End If

                If rsDayTrans2.Rows.Count > 0 Then
                    ' Concatenating with "" turns a DBNull into an empty string, and Val of that
                    ' is 0.
                    rpTotalCrCash = Val(rsDayTrans2.Rows(0).Item(0) & "")
                    rpTotalDrCash = Val(rsDayTrans2.Rows(0).Item(1) & "")
                End If


                ' Both tables are dropped as soon as their data is read, before the opening
                ' balance queries run.
                DropTableExist(tblDayTrans, True)
                DropTableExist(tblDayTrans2, True)


                ''Opening Balance
                If pCurrencyCode <> "" Then
                    ' The opening balance belongs to the GL number of account type code 1, in the
                    ' requested currency when one is given. Without a currency, the first row
                    ' returned is used.
                    rsDayTrans2 = OpenDataTable("Select GLAccountNumber from AccountType where code=1 and UPPER(CurrencyCode) = '" & pCurrencyCode.ToUpper.Replace("'", "''") & "'", "", True)
                Else
                    rsDayTrans2 = OpenDataTable("Select GLAccountNumber from AccountType where code=1", "", True)
                End If

                If rsDayTrans2.Rows.Count > 0 Then
                    vEndAcno = Val(rsDayTrans2.Rows(0).Item(0) & "")
                End If

                ' For a date before the working date, the balance is computed by
                ' dBalances.GetOpBalOnDate, with branch 0 passed when no branch is given. On the
                ' working date it is read from the stored opening balance instead: from Accounts
                ' when no branch is given, or from branchglpl for the given branch.
                If (vBrDate <> pDate) Then
                    ObjBal = New dBalances
                    If IsNothing(pBrCode) Then
                        rpOpeningBal = ObjBal.GetOpBalOnDate(vEndAcno, pDate, 0)
                    Else
                        rpOpeningBal = ObjBal.GetOpBalOnDate(vEndAcno, pDate, pBrCode)
                    End If
                Else
                    If IsNothing(pBrCode) Then
                        vSQL = "Select " & GetIsNullForSQL() & "(OpeningBalance,0) from Accounts where acno = " & vEndAcno
                    Else
                        vSQL = " Select " & GetIsNullForSQL() & "(openingbalance,0) from branchglpl where acno = " & vEndAcno & " and branchcode = " & pBrCode
                    End If
                    rsDayTrans2 = OpenDataTable(vSQL, TableName, True)
                    ' If no row is found, rpOpeningBal keeps whatever value the caller passed in.
                    If rsDayTrans2.Rows.Count <> 0 Then
                        rpOpeningBal = Val(rsDayTrans2.Rows(0).Item(0) & "")
                    End If
                End If 'end if for branch wise opening.
            End If
        Catch ex As Exception
            ' Any failure is wrapped by LANVOVEXError and rethrown under the name "GetCashBookRs".
            Throw LANVOVEXError(ex, "GetCashBookRs", gModuleName, True)
        Finally
            ' On Oracle the staging tables are ordinary tables, so they are dropped here as well,
            ' which also covers the error path. On SQL Server they are # tables tied to the
            ' session, and the connection is closed instead.
            If DBType <> EnumClass.DataBaseTypeEnum.SQLServer Then
                DropTableExist(tblDayTrans, True)
                DropTableExist(tblDayTrans2, True)
            Else
                cnClose()
            End If

            rsDayTrans2 = Nothing
            ObjBal = Nothing
        End Try
        ' Only the ordered second-stage table is returned; the totals and opening balance reach
        ' the caller through the ByRef parameters.
        Return rsDayTrans
    End Function


End Class
