' Builds the data for a set of account and customer reports and returns each as a DataTable. Each
' report function assembles one SQL string that joins accounts to customer, picks Oracle or SQL
' Server syntax from DBType, and adds an account or customer number range and a branch filter
' before handing the text to OpenDataTable. When mShowSecondDate is set, each report date also
' gets a second column looked up in RegionDatemst; otherwise those columns are filled with empty
' strings so the table keeps the same column names. SavingInterestCertRs works in two steps: it
' first fills a temporary table of summed amounts, then joins it to the account and rate tables,
' and clears it up in its Finally block. Every failure is wrapped by LANVOVEXError with the method
' name and rethrown.
#Region "Imports"

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System
Imports System.Data
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Math
Imports Solroza.Banking.CBS.Enums
#End Region

Partial Public Class dPRTProcess
    Inherits clsCommon
#Region "Private Variable Declaration"
#End Region

#Region "Report functions"

    ''' <summary>
    ''' Ind picks the row filter: 1 keeps customers flagged minor, on accounts with basetype above
    ''' 1, who have turned 18 by StDate; 2 keeps accounts in the pending-to-major or irregular
    ''' status; any other value adds no extra filter, so every account in the range comes back.
    ''' </summary>
    Public Function MinorToMajor(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                               ByVal EndAcno As Double, ByVal StDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim ssql As String

        Try
            ' Every column is renamed to a fixed alias, so the returned table's column names are
            ' these aliases, not the database names; the region-date columns further down reuse
            ' them with an O prefix.
            ssql = " select s.BranchCode as mbrcode,s.acno,s.Actype as maccode, s.OpeningDate as mopdate, " & _
                                    " s.Ledger as mledger, s.Status as mstatus, s.OperationMode as moprmode, " & _
                                    " s.OpeningBalance as mopbal, s.StatementFrequency as mstatfrq, " & _
                                    " s.StatementDate as mstatdt, s.ClosingDate as mclosdt,"
            ssql = ssql & " c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, " & _
             " c.Name as mname, c.ShortName as mshtname, c.BirthDate as mbrthdt, " & _
             " c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
             " c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, " & _
             " c.ResPin as mrpin, c.ResPhone1 as mrphon1, c.ResPhone2 as mrphon2, " & _
             " c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, " & _
             " c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, " & _
             " c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
             " c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, " & _
             " c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
             " c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt, " & _
             " c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
             " c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, " & _
             " c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, s.CurrencyCode,   c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, " & _
             " c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, c.NoofShares as msharenos, "
            ' The column list above ends with a comma, so this majority-date expression must
            ' always be appended next. It is birth date plus 18 years, 216 months on Oracle; for
            ' example, a birth date of 2006-03-15 gives 2024-03-15.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ssql = ssql & " add_months(c.BirthDate,12*18) As mmajordt "
            Else
                ssql = ssql & " dateadd(Year, 18, c.BirthDate) As mmajordt "
            End If
            ' Each RegionDatemst subquery is scalar: a date with no matching EnglishDate row
            ' yields null, and a date with more than one matching row makes the query fail.
            If mShowSecondDate = True Then
                ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.OpeningDate) as Omopdate " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.StatementDate) as Omstatdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.ClosingDate) as Omclosdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt "
                ' The majority-date expression is repeated here because a select-list alias such
                ' as mmajordt cannot be used inside the same select list.
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = add_months(c.BirthDate,12*18)) as Ommajordt "
                Else
                    ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = dateadd(Year, 18, c.BirthDate)) as Ommajordt "
                End If
            Else
                ' The empty-string columns keep the DataTable shape identical to the branch above,
                ' so callers can read the O-prefixed columns whichever way the flag is set.
                ssql = ssql & " , '' as Omopdate , '' as Omstatdt , '' as Omclosdt " & _
                              ", '' as Ombrthdt , '' as Omanniverdt , '' as Ompassexpdt , '' as Ommajordt "

            End If

            ' A null status counts as 0, and rows with status 9 are left out. A CustInd of "A", in
            ' either case, ranges on the account number; any other value ranges on the customer
            ' code. Both ends of the range are inclusive, and a start above the end returns no
            ' rows.
            ssql = ssql & " from accounts s ,customer c Where s.CustomerNumber = c.Code and " & _
             GetIsNullForSQL() & "(s.status,0) <> 9 " & _
             " and " & VB.IIf(UCase(CustInd) = "A", "s.acno", "c.code") & " Between " & StAcno & " and " & EndAcno

            Select Case Ind
                Case 1
                    If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                        ' Age here is the day difference divided by 365.254. For example, someone
                        ' born 2006-01-01 passes with StDate 2024-01-02 (6575 days, about 18.001)
                        ' but not with 2024-01-01 (6574 days, about 17.998).
                        ssql = ssql & " and ((to_date('" & GetDateStringForSQL(StDate, False) & "')-c.birthdate)/365.254) >= 18 and c.minor = 1 and s.basetype>1"
                    Else
                        ' The majority date is compared with StDate, so only completed years
                        ' count.
                        ssql = ssql & " and dateadd(year, 18, c.birthdate) <= '" & GetDateStringForSQL(StDate, False) & "' " & _
                                    " and c.minor = 1 and s.basetype>1"
                    End If
                Case 2
                    ' The status list is built from the two enum values as numbers.
                    ssql = ssql & " and s.status in (" & EnumStatus.CBS_STATUS_PENDING_TO_MAJOR & "," & EnumStatus.CBS_STATUS_IRREGULAR & ")" & " and s.basetype >1"
            End Select
            ' The head-office branch code sees every branch; any other branch code restricts the
            ' rows to that branch.
            If BrCode <> HOBRANCHCODE Then ssql = ssql & " and s.branchcode = " & BrCode

            ' TableName names the returned table; an error in building or running the query never
            ' returns a partial table, because the Catch rethrows.
            MinorToMajor = OpenDataTable(ssql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MinorToMajor", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists accounts with qistransaction rows whose due date falls between StDate and EndDate and
    ''' that have no trndate yet. There is one row per such entry, so an account with several
    ''' outstanding due dates appears several times.
    ''' </summary>
    Public Function QISStmtNotSubmit(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                           ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim ssql As String

        Try
            ssql = " select s.BranchCode as mbrcode,s.acno,d.duedate as mqisduedt, " & _
                         " c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, " & _
                         " c.Name as mname, c.ShortName as mshtname, c.BirthDate as mbrthdt, " & _
                         " c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
                         " c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, " & _
                         " c.ResPin as mrpin, c.ResPhone1 as mrphon1, c.ResPhone2 as mrphon2, " & _
                         " c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, " & _
                         " c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, " & _
                         " c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
                         " c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, " & _
                         " c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
                         " c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt, " & _
                         " c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
                         " c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, " & _
                         " c.Location as mloca, c.Minor as mminor, c.Staff as mstaff,  c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, s.CurrencyCode, " & _
                         " c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, c.NoofShares as msharenos "
            If mShowSecondDate = True Then
                ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = d.duedate) as Omqisduedt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                                  " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt "
            Else
                ssql = ssql & " , '' as Omqisduedt , '' as Ombrthdt ,'' as Omanniverdt, '' as Ompassexpdt "
            End If
            ' qistransaction is matched on both AcNo and BranchCode. A null d.trndate is what
            ' marks an entry as outstanding. The due-date range is inclusive at both ends.
            ssql = ssql & " from accounts s ,customer c, qistransaction d " & _
                              " Where s.CustomerNumber = c.Code And s.AcNo = d.AcNo And s.BranchCode = d.BranchCode " & _
                              " and " & GetIsNullForSQL() & "(s.status,0) <> 9 and d.trndate is null " & _
                              " and d.duedate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                              " and " & VB.IIf(UCase(CustInd) = "A", "s.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            If BrCode <> HOBRANCHCODE Then ssql = ssql & " and s.branchcode = " & BrCode

            QISStmtNotSubmit = OpenDataTable(ssql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "QISStmtNotSubmit", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists loan accounts whose dues are fully matched by receipts and whose instalment amount
    ''' lies between curStAmt and curEnAmt. The customer join here also requires the same branch
    ''' code as the account.
    ''' </summary>
    Public Function ApprLetterToParty(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                             ByVal EndAcno As Double, ByVal curStAmt As Decimal, ByVal curEnAmt As Decimal, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim ssql As String

        Try
            ssql = " select s.branchcode as mbrcode,s.Actype as maccode, s.acno,s.OpeningDate as mopdate, " & _
                                  "s.ClosingDate as mclosdt, " & _
                                  " a.principle as mloanamt,a.instalmentamount,"
            ssql = ssql & " c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, " & _
             " c.Name as mname, c.ShortName as mshtname, c.BirthDate as mbrthdt, " & _
             " c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
             " c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, " & _
             " c.ResPin as mrpin, c.ResPhone1 as mrphon1, c.ResPhone2 as mrphon2, " & _
             " c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, " & _
             " c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, " & _
             " c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
             " c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, " & _
             " c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
             " c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , " & _
             " c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
             " c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, " & _
             " c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, s.CurrencyCode, " & _
             " c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, " & _
             " c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, c.NoofShares as msharenos "
            If mShowSecondDate = True Then
                ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                                  " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt "
            Else
                ssql = ssql & " , '' as Ombrthdt , '' as Omanniverdt , '' as Ompassexpdt "
            End If

            ssql = ssql & " from loandetails a,accounts s ,customer c " & _
                 " Where a.acno = s.acno and a.branchcode = s.branchcode and " & _
                 " s.CustomerNumber = c.Code And s.BranchCode = c.BranchCode " & _
                 " and " & GetIsNullForSQL() & "(s.status,0) <> 9 and " & _
                 VB.IIf(UCase(CustInd) = "A", "s.acno", "c.code") & " Between " & StAcno & " and " & EndAcno

            ' Each due and received part counts as 0 when null. For example, dues of 1000 + 120 +
            ' null make 1120, and receipts of 1000 + 120 + 0 make 1120, so the difference is 0 and
            ' the loan is kept; any remaining balance, either way, drops it.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ssql = ssql & " and ((nvl(dueprinciple,0)+nvl(dueinterest,0)+ nvl(duecharges,0))-(nvl(recprinciple,0)+nvl(recinterest,0)+nvl(reccharges,0)))=0 "
            Else
                ssql = ssql & " and ((isnull(dueprinciple,0)+isnull(dueinterest,0)+ isnull(duecharges,0))-(isnull(recprinciple,0)+isnull(recinterest,0)+isnull(reccharges,0)))=0 "
            End If
            ' Both amount bounds are inclusive and are written into the SQL as plain numbers.
            ssql = ssql & " and a.instalmentamount between " & curStAmt & " and " & curEnAmt
            If BrCode <> HOBRANCHCODE Then ssql = ssql & " and s.branchcode = " & BrCode

            ApprLetterToParty = OpenDataTable(ssql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApprLetterToParty", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists transactions dated on or after StDate whose passing record carries the
    ''' inoperative-account or dormant-account activation reason code. Rows are ordered by account
    ''' number.
    ''' </summary>
    Public Function InOperativeAcTrn(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                              ByVal EndAcno As Double, ByVal StDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim ssql As String
        Dim tblName As String

        Try
            ssql = ""
            ' Only a StDate equal to WorkingDate reads DailyTransactions; any other start date
            ' reads Monthlytransactions instead.
            If StDate <> WorkingDate Then
                tblName = "Monthlytransactions "
            Else
                tblName = "DailyTransactions"
            End If

            ' crdr codes up to 3 are labelled Cr and codes from 4 up are labelled Dr; a null crdr
            ' gives a null label.
            ssql = " select a.branchcode as mbrcode, case when a.crdr <=3 then 'Cr' when a.crdr >=4 then 'Dr' end as mcrdr, " & _
             " a.amount, g.name mtrntyp, a.trndate mtrndt, " & _
             " b.acno,b.OpeningDate as mopdate, b.ClosingDate as mclosdt, "
            ssql = ssql & " c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, " & _
             " c.Name as mname, c.ShortName as mshtname, c.BirthDate as mbrthdt, " & _
             " c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
             " c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, " & _
             " c.ResPin as mrpin, c.ResPhone1 as mrphon1, c.ResPhone2 as mrphon2, " & _
             " c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, " & _
             " c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, " & _
             " c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
             " c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, " & _
             " c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp," & _
             " c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , " & _
             " c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, " & _
             " c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, b.CurrencyCode, c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, " & _
             " c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, c.NoofShares as msharenos "
            If mShowSecondDate = True Then
                ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = b.OpeningDate) as Omopdate " & _
                              " , ( Select RegionDate From RegionDatemst where Englishdate = a.trndate ) as omtrndt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = b.ClosingDate) as Omclosdt "
            Else
                ' These are the same O-prefixed names as the branch above, but the last columns
                ' come in a different order, so callers should read them by name rather than by
                ' position.
                ssql = ssql & " , '' as Ombrthdt , '' as Omanniverdt , '' as Ompassexpdt , '' as Omopdate, '' as Omclosdt , '' as Omtrndt"

            End If

            ' trnpassingind is matched on auto, trndate and branchcode together, which ties each
            ' transaction to its passing record and reason code. There is no upper date bound, so
            ' everything from StDate onward is included. Here the account range uses the
            ' transaction's acno.
            ssql = ssql & " from " & tblName & " a, accounts b,customer c,transactiontype g, trnpassingind f" & _
             " Where a.BranchCode = b.BranchCode And a.AcNo = b.AcNo " & _
             " and b.customernumber = c.code and b.branchcode = c.branchcode" & _
             " and a.type = g.code and a.auto = f.auto" & _
             " and a.trndate = f.trndate" & _
             " and a.branchcode = f.branchcode " & _
             " and a.trndate >='" & GetDateStringForSQL(StDate, False) & "' and f.reasoncode in (" & EnumTransactionReasonCode.CBS_TRANS_REASON_CODE_INOP_AC_ACTIVET & "," & EnumTransactionReasonCode.CBS_TRANS_REASON_CODE_DORMANT_AC_ACTIVET & ") and " & _
             GetIsNullForSQL() & "(b.status,0) <>9 " & _
             " and " & VB.IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            If BrCode <> HOBRANCHCODE Then ssql = ssql & " and b.branchcode = " & BrCode
            ssql = ssql & " order by a.acno "

            InOperativeAcTrn = OpenDataTable(ssql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InOperativeAcTrn", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists cheque books issued between StDate and EndDate that are more than 80% used but not
    ''' fully used. EdCHQPage is the first cheque number plus pages; for example, 101 with 10 pages
    ''' gives 111.
    ''' </summary>
    Public Function UsedCheque(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, _
                            ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, _
                            Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim ssql As String

        Try
            ssql = "select a.acno as macno,a.branchcode as mbrcode,a.chequeAlpha,a.chequenumber as StCHQPage, (a.chequenumber+pages) as EdCHQPage, " & _
                                " c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, " & _
                                " c.Name as mname, c.ShortName as mshtname, c.BirthDate as mbrthdt, " & _
                                " c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
                                " c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, " & _
                                " c.ResPin as mrpin, c.ResPhone1 as mrphon1, c.ResPhone2 as mrphon2, " & _
                                " c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, " & _
                                " c.OfficeAddress1 as moadd1, c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, " & _
                                " c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
                                " c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, " & _
                                " c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
                                " c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , " & _
                                " c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
                                " c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, " & _
                                " c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, " & _
                                "b.CurrencyCode,  c.ITCode as mitcode, c.Joint as mjonit, " & _
                                "c.PassportNumber as mpassport, " & _
                                " c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, c.NoofShares as msharenos "

            If mShowSecondDate = True Then
                ssql = ssql & " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                              " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                                  " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt "
            Else
                ssql = ssql & " , '' as Ombrthdt , '' as Omanniverdt , '' as Ompassexpdt "
            End If
            ssql = ssql & " from chequebook a,accounts b, customer c " & _
             " Where a.AcNo = b.AcNo And a.BranchCode = b.BranchCode and b.customernumber = c.code "
            ' The percentage used is the count of PaidInd characters other than '0', times 100,
            ' divided by the length. For example, "1111111110" gives 90 and is kept, while
            ' "1111111100" gives 80 and "1111111111" gives 100, and both are dropped. On Oracle,
            ' an all-'0' string becomes null after replace, so that book is dropped.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ssql = ssql & " and nvl(b.status,0) <> 9 and (Length(replace(a.PaidInd,'0','')) * 100) /Length(a.PaidInd)  > 80 and (Length(replace(a.PaidInd,'0','')) * 100) /Length(a.PaidInd) <100 "
            Else
                ' Len returns an int here, so the product is taken as a decimal and the
                ' division keeps the fraction, as on Oracle.
                ssql = ssql & " and IsNull(b.status,0) <> 9 and  (Len(replace(a.PaidInd,'0','')) * 100.0) /Len(a.PaidInd)  > 80  and (Len(replace(a.PaidInd,'0','')) * 100.0) /Len(a.PaidInd) <100 "
            End If
            ssql = ssql & " and a.issueddate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' " & _
                            " and " & VB.IIf(UCase(CustInd) = "A", "a.acno", "c.code") & " Between " & StAcno & " and " & EndAcno
            ' The branch filter is applied to the cheque book's branch code.
            If BrCode <> HOBRANCHCODE Then ssql = ssql & " and a.branchcode = " & BrCode
            ' Books are grouped per account and cheque series, then run in number order.
            ssql = ssql & " order by a.acno,a.chequealpha,a.chequenumber "

            UsedCheque = OpenDataTable(ssql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UsedCheque", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the account number and the holder's name, address and phones for each account linked
    ''' to a surety record whose master row has custno equal to mCustno, in the order of the link
    ''' rows' auto value. No branch or status filter applies, and mCustno is only read.
    ''' </summary>
    Public Function GetSurety(ByRef mCustno As Integer) As DataTable
        Dim ssql As String

        Try
            ssql = " select a.acno as SurNo,d.name as SurName, c.CurrencyCode, " & _
                         " d.resaddress1 as SurAdd1,d.resaddress2 as SurAdd2,d.resaddress3 as SurAdd3, " & _
                         " d.rescity as SurCity,d.resPin as SurPin,d.resphone1 as SurPhone1,d.resphone2 as SurPhone2 " & _
                            " from suretyaccount a, suretymaster b, accounts c, customer d " & _
                            " Where b.auto = a.suretycode And a.AcNo = c.AcNo And a.BranchCode = c.BranchCode " & _
                            " and c.customernumber = d.code and b.custno = " & mCustno & _
                            " order by a.auto "
            GetSurety = OpenDataTable(ssql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSurety", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' First sums the matching monthly transaction amounts per account and date into a temporary
    ''' table, then joins that table to the account, customer, balance and rate tables for the
    ''' certificate rows. pCloseInd 0 leaves out status-9 accounts; any other value keeps them.
    ''' </summary>
    Public Function SavingInterestCertRs(ByVal pStAcNo As Double, ByVal pEnAcno As Double, ByVal pStDate As Object, _
                                         ByVal pEnDate As Object, ByVal pCloseInd As Short) As DataTable
        Dim sSQL As New System.Text.StringBuilder
        Dim mTmpTable As String
        Try

            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    ' The table name carries the time to hundredths of a second, so calls made
                    ' within the same hundredth would try to create the same name. On Oracle this
                    ' is an ordinary table, which Finally drops.
                    mTmpTable = "tmpSavingCerti" & CDate(Now).ToString("ddMMyyHHmmssff")
                    sSQL.Append(" create table " & mTmpTable & " as select m.acno,m.trndate,nvl(sum(m.amount),0) as intamount  ")

                    sSQL.Append(" from monthlytransactions m ")
                    ' The rows are restricted by fixed type, crdr and voucher type codes, a status
                    ' of null or 0, authorised = 1, and an inclusive date range; grouping by acno
                    ' and trndate gives one summed amount per account per date.
                    sSQL.Append(" where m.acno between " & pStAcNo & " and " & pEnAcno & "  and m.type=21 and m.crdr = 3 and m.vouchertype = 1010 ")
                    sSQL.Append(" and nvl(m.status,0)=0 and m.authorised=1 and m.trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "'  ")
                    sSQL.Append(" group by m.acno,trndate ")
                    ExecuteQuery(sSQL.ToString, True, 180)
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    ' The # prefix makes this a local temporary table that exists only on the
                    ' connection that created it, so the select below must run on that same
                    ' connection.
                    mTmpTable = "#tmpSavingCerti" & CDate(Now).ToString("ddMMyyHHmmssff")
                    sSQL.Append(" select m.acno,m.trndate,isnull(sum(m.amount),0) as intamount into " & mTmpTable)
                    sSQL.Append(" from monthlytransactions m ")
                    sSQL.Append(" where m.acno between " & pStAcNo & " and " & pEnAcno & "  and m.type=21 and m.crdr = 3 and m.vouchertype = 1010 ")
                    sSQL.Append(" and isnull(m.status,0)=0 and m.authorised=1 and m.trndate between '" & GetDateStringForSQL(pStDate, False) & "' and '" & GetDateStringForSQL(pEnDate, False) & "'  ")
                    sSQL.Append(" group by m.acno,trndate ")
                    ExecuteQuery(sSQL.ToString, False, 180)
            End Select
            ' Setting Length to 0 empties the builder so that it can be reused for the second
            ' query.
            sSQL.Length = 0

            sSQL.Append(" select l1.trndate, c.title,c.code as custno,c.resaddress1,c.resaddress2,c.resaddress3,  ")
            sSQL.Append(" c.rescity,c.respin,c.resphone1,c.resphone2, at.alphacode,a.acno,a.name,a.openingdate, ")
            sSQL.Append(" l1.intamount, a.CurrencyCode,am.ClearBalance ,i.Rate1  ")
            ' Rate1 comes from the credit-rate pattern row whose StartingDate to EndingDate period
            ' contains pStDate, so it is the rate at the start of the period. If more than one row
            ' of the pattern covers that date, each account and date row is repeated. Currency
            ' codes are compared without regard to case.
            sSQL.Append(" from accounts a,accounttype at,customer c,AccountMaster am,creditratepattern i ,  ")
            sSQL.Append(mTmpTable & " l1 where a.acno = l1.acno and a.actype=at.code   ")
            sSQL.Append(" and UPPER(a.currencycode) = UPPER(at.currencycode) and a.acno = am.acno and l1.acno = am.acno   ")
            sSQL.Append(" and a.customernumber=c.code ")
            sSQL.Append(" and am.crpattern = i.code ")
            sSQL.Append(" and '" & GetDateStringForSQL(pStDate, False) & "' between i.StartingDate and i.EndingDate ")
            If pCloseInd = 0 Then
                sSQL.Append("  and " & GetIsNullForSQL() & "(a.status,0)<>9")
            End If
            sSQL.Append(" order by a.acno")
            SavingInterestCertRs = OpenDataTable(sSQL.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LoanInterestCertRs", gModuleName, True)
        Finally
            ' This cleanup runs on both success and failure. The Oracle table is dropped by name,
            ' while on SQL Server the connection is closed instead of dropping the # table.
            Select Case DBType
                Case EnumClass.DataBaseTypeEnum.Oracle
                    DropTableExist(mTmpTable, True)
                Case EnumClass.DataBaseTypeEnum.SQLSERVER
                    cnClose()
            End Select
        End Try
    End Function

#End Region

End Class
