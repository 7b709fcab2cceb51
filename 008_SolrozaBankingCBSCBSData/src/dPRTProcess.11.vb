' Builds SQL text for bank-guarantee, locker, customer and surety notice reports, and returns each
' result as a DataTable from OpenDataTable. Every method follows the same sequence: a fixed column
' list, then either RegionDate lookups from RegionDatemst or empty-string placeholders under the
' same aliases, then joins and filters built from the parameters. A branch filter is added only
' when BrCode differs from HOBRANCHCODE. The methods share no state beyond inherited members such
' as TableName, DBType and the SQL helper functions. Any exception is passed to LANVOVEXError, and
' the value it returns is thrown.
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class dPRTProcess
    Inherits clsCommon

    ''' <summary>
    ''' Returns guarantee rows joined to their account and customer, filtered by an account or
    ''' customer number range and by one guarantee date chosen through Ind: 1 uses CancelDate, 2
    ''' IssueDate, 3 RevokeDate and any other value ExpiryDate. With Ind = 4 and favouringLetterReq
    ''' = 1, a guarantee can appear twice, once with the customer's name and address and once with
    ''' the favouring party's, tagged by MainCust.
    ''' </summary>
    Public Function BGExpRevExtInvk(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal favouringLetterReq As Short = 0) As DataTable
        Dim SqlStr As String
        Dim Sql2 As String
        Try
            SqlStr = "select s.branchcode as mbrcode,s.acno as macno, s.Actype as maccode, s.OpeningDate as mopdate, s.Ledger as mledger, " & _
                    "s.Status as mstatus, s.OperationMode as moprmode, s.OpeningBalance as mopbal, s.StatementFrequency as mstatfrq, " & _
                    "s.StatementDate as mstatdt, s.ClosingDate as mclosdt, " & _
                    "c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, c.Name as mname, c.ShortName as mshtname, " & _
                    "c.BirthDate as mbrthdt, c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
                    "c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, c.ResPin as mrpin, c.ResPhone1 as mrphon1, " & _
                    "c.ResPhone2 as mrphon2, c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, c.OfficeAddress1 as moadd1, " & _
                    "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
                    "c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
                    "c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
                    "c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, " & _
                    "c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, " & _
                    "c.NoofShares as msharenos, " & _
                    "g.GuaranteeNo as mbgno, g.IssueDate as missdt, g.Amount as mbgAmt, g.Favouring as mFavour, g.Address as mfaAdd, g.Details as mbgDetail, g.GuaranteeType as  mbgTyp, " & _
                    "g.LimitNo as mbglmt, g.CommPattern as mcompat, g.Commission as mCommi, g.OtherCharges as mbgcharg, g.SigningAuthority as msingautho, " & _
                    "g.VoucherType as mbgVchTyp, g.RefNo as mbgRefno, g.GrntPeriodMM as mbgperMM, g.GrntPeriodDD as mbgperDD, g.EffectiveDate as mbgEffdt, " & _
                    "g.ExpiryDate as mExpdt, g.ClaimPeriodMM as mclmperMM, g.ClaimPeriodDD as mclmperDD, g.ClaimExpiryDate as mclmExpDt, g.Remarks as mBgRem, " & _
                    "g.SecurityRemarks as mgbSecRem, g.OtherBankName as mobnk, g.OtherBankAcNo as mobnkac, g.OtherBankGntNo as mobnkbgno, g.OtherBankIssueDate as mobgissdt, " & _
                    "g.OtherBankRemarks as mobnkRem, g.CancelDate as mcanceldt, g.CancelReason as mcancRes, g.CancelCharges as mCancCharg, g.RevokeDate as mbgRevok, " & _
                    "g.RevokeReason as mbgrevokRes, g.RetireDate as mretiredt, g.RetireReason as retireRes, " & _
                    " g.PaymentBy as mpayny, g.PaymentGivenTo as mpaygiven, g.InstrumentNo as minstno, g.InstrumentDate as minstuDT, " & _
                    "g.InstrumentAmount as minstAmnt, g.InstFavouring as minstFav, g.ClaimRefNo as mclmRefno, s.CurrencyCode,  " & _
                    "g.ClaimDate as mclmDt, g.ClaimAmount as mclmAmt, g.AppraisalDate as mapprDt,  " & _
                    "g.AppraisalBy as mappby, g.PassedAmount as mpassamt, g.PassedBy as mpassby, g.PassDate as mpasdt, g.ClaimRemtBy as mclmremtby, " & _
                    "g.ClaimInstNo as mclminsrno,  g.ClaimInstDate as clminstDt, g.InvokeReason as minvkRes "


            ' When mShowSecondDate is set, each date column gets a companion O-prefixed column
            ' holding the matching RegionDate. A date with no row in RegionDatemst yields NULL.
            ' The Else branch emits the same aliases as empty strings, so the column set does not
            ' depend on the flag.
            If mShowSecondDate = True Then
                SqlStr = SqlStr & " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.OpeningDate) as Omopdate " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.StatementDate) as Omstatdt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.ClosingDate) as Omclosdt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.IssueDate) as Omissdt" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.EffectiveDate) as OmbgEffdt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.ExpiryDate) as OmExpdt" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.ClaimExpiryDate) as OmclmExpDt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.OtherBankIssueDate) as Omobgissdt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.CancelDate) as Omcanceldt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.RevokeDate) as OmbgRevok" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.RetireDate) as Omretiredt" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.InstrumentDate) as OminstuDT" & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.ClaimDate) as OmclmDt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.AppraisalDate) as OmapprDt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.PassDate) as Ompasdt " & _
                    " , ( Select RegionDate From RegionDatemst Where EnglishDate = g.ClaimInstDate) as OclminstDt "
            Else
                SqlStr = SqlStr & " , '' as Omopdate , '' as Omstatdt , '' as Omclosdt , '' as Ombrthdt , '' as Omanniverdt" & _
                    " , '' as Ompassexpdt , '' as Omissdt , '' as OmbgEffdt, '' as OmExpdt" & _
                    " , '' as OmclmExpDt  , '' as Omobgissdt , '' as Omcanceldt" & _
                    " , '' as OmbgRevok , '' as Omretiredt , '' as OminstuDT  , '' as OmclmDt" & _
                    " , '' as OmapprDt , '' as Ompasdt , '' as OclminstDt "
            End If


            ' The MainCust marker column exists only in the favouring-letter case. The text "1
            ' MainCust" is later searched for and replaced, so its spelling must match the Replace
            ' call below.
            If Ind = 4 AndAlso favouringLetterReq = 1 Then
                SqlStr = SqlStr & ",1 MainCust "
            End If

            ' The ISNULL-style helper maps a NULL status to 0, so guarantees with status 9 are
            ' left out while those with no status stay in. CustInd "A" (any case, via UCase)
            ' ranges over g.acno; any other value ranges over c.code. Both bounds are inclusive:
            ' for example, 1001 and 1050 keep accounts 1001 through 1050.
            SqlStr = SqlStr & " from GuaranteeIssue g ,accounts s,customer c  " &
            "Where g.Acno = s.Acno And s.CustomerNumber = c.Code And " &
            GetIsNullForSQL() & "(g.Status,0) <> 9  " &
            " and " & IIf(UCase(CustInd) = "A", "g.acno", "c.code") &
            " Between " & StAcno & " and " & EndAcno

            ' HOBRANCHCODE sees all branches; any other code restricts rows to accounts held at
            ' that branch.
            If BrCode <> HOBRANCHCODE Then
                SqlStr = SqlStr & " and s.branchcode = " & BrCode
            End If

            ' Dates are rendered by GetDateStringForSQL and quoted, and BETWEEN keeps both StDate
            ' and EndDate themselves.
            If Ind = 1 Then
                SqlStr = SqlStr & " and g.CancelDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 2 Then
                SqlStr = SqlStr & " and g.IssueDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            ElseIf Ind = 3 Then
                SqlStr = SqlStr & " and g.RevokeDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            Else
                SqlStr = SqlStr & " and g.ExpiryDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "'"
            End If

            ' The second half of the UNION is the whole query built so far, with three textual
            ' swaps: c.Name becomes G.Favouring, the marker becomes 2, and c.ResAddress1 becomes
            ' g.Address. Replace is case-sensitive by default, and c.Name and c.ResAddress1 each
            ' appear once in the column list, so only mname and mradd1 change. The WHERE clause is
            ' copied unchanged, so both halves select the same guarantees. UNION drops rows that
            ' come out identical in both halves.
            If Ind = 4 AndAlso favouringLetterReq = 1 Then
                Sql2 = " Union " & Replace(SqlStr, "c.Name", "G.Favouring")
                Sql2 = Replace(Sql2, "1 MainCust", "2 MainCust")
                Sql2 = Replace(Sql2, "c.ResAddress1", "g.Address")
                SqlStr = SqlStr & Sql2

                ' Sorting by account and then MainCust puts each customer row (1) directly before
                ' its favouring-party row (2). The sort key is written unqualified for Oracle and
                ' as s.ACNo for other database types.
                If DBType = DataBaseTypeEnum.Oracle Then
                    SqlStr = SqlStr & " order by ACNo,MainCust"
                Else
                    SqlStr = SqlStr & " order by s.ACNo,MainCust"
                End If
            End If

            ' Assigning to the function name sets the return value. No ordering is applied unless
            ' the favouring-letter branch ran.
            BGExpRevExtInvk = OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BGExpRevExtInvk", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns locker accounts with their account and customer details whose rent DueDate falls
    ''' within StDate..EndDate. Each row's stored LockerRent (mlRent) is then replaced with the
    ''' amount from clsReport4.CalcDueRent as of EndDate. iStaffOther narrows rows by the customer's
    ''' Staff flag: 1 keeps staff only, 2 keeps non-staff, and 0 keeps all.
    ''' </summary>
    Public Function LockerApplication(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal iStaffOther As Short = 0) As DataTable
        Dim SqlStr As String
        Dim dtLocker As DataTable
        Dim mRent As Decimal
        Dim RepFunc As clsReport4
        Try
            SqlStr = "select l.LockerType,c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, c.Name as mname, c.ShortName as mshtname, " & _
                    "c.BirthDate as mbrthdt, c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
                    "c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, c.ResPin as mrpin, c.ResPhone1 as mrphon1, " & _
                    "c.ResPhone2 as mrphon2, c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, c.OfficeAddress1 as moadd1, " & _
                    "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
                    "c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
                    "c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
                    "c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, " & _
                    "c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, " & _
                    "c.NoofShares as msharenos,c.BranchCode as mbrcode, s.acno ,s.Actype as maccode, s.OpeningDate as mopdate, s.Ledger as mledger , " & _
                    "s.Status as mstatus, s.OperationMode as moprmode, s.OpeningBalance as mopbal, s.StatementFrequency as mstatfrq, " & _
                    "s.StatementDate as mstatdt, s.ClosingDate as mclosdt, l.Particulars as mlparti, l.OperationMode as mopmod, l.RefAcNo as mrefAc, " & _
                    "l.RefDepNo as mdepno,l.DepositAmount as mdepAmt, l.Freezing as mfreez, l.LockerType as mlType, l.LockerNumber as mlno," & _
                    "l.Period as mperiod, s.CurrencyCode, l.LockerRent as mlRent,l.RentPaidDate as mrentPaidDt, l.DueDate as mrentDueDt, " & _
                    "l.LastOperationDate as mlstopdt, l.LastOperationName as mlstopnm  "

            ' Same pattern as the guarantee report: RegionDate lookups when requested, otherwise
            ' empty-string columns under identical aliases.
            If mShowSecondDate = True Then
                SqlStr = SqlStr & " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.OpeningDate) as Omopdate " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.StatementDate) as Omstatdt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = s.ClosingDate) as Omclosdt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = l.RentPaidDate) as OmrentPaidDt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = l.DueDate) as OmrentDueDt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = l.LastOperationDate) as Omlstopdt "
            Else
                SqlStr = SqlStr & " , '' as Ombrthdt , '' as Omanniverdt , '' as Ompassexpdt " & _
                        ", '' as Omopdate  , '' as Omstatdt , '' as Omclosdt" & _
                        ", '' as OmrentPaidDt , '' as OmrentDueDt , '' as Omlstopdt "
            End If

            ' Lockers are linked to customers through accounts. CustInd "A" ranges over l.acno,
            ' otherwise over c.code, both bounds inclusive.
            SqlStr = SqlStr & " from lockeraccount l,accounts s, customer c where l.acno = s.acno and s.customernumber =c.code " & _
            " and " & IIf(UCase(CustInd) = "A", "l.acno", "c.code") & " Between " & StAcno & " and " & EndAcno

            If BrCode <> HOBRANCHCODE Then
                SqlStr = SqlStr & " and s.branchcode = " & BrCode
            End If

            ' A NULL locker status counts as 0, so only status 9 is excluded.
            SqlStr = SqlStr & " and l.DueDate between '" & GetDateStringForSQL(StDate, False) & "' and '" & GetDateStringForSQL(EndDate, False) & "' and  " & GetIsNullForSQL() & " (l.Status,0) <> 9 "

            ' For 2 the test is <> 1 after mapping NULL to 0, so customers with no Staff value
            ' count as non-staff. Values other than 1 and 2 add no filter.
            If iStaffOther = 1 Then
                SqlStr = SqlStr & "  and " & GetIsNullForSQL() & "(C.Staff,0) = " & iStaffOther & " "
            ElseIf iStaffOther = 2 Then
                SqlStr = SqlStr & "  and " & GetIsNullForSQL() & "(C.Staff,0) <> 1  "
            End If

            ' Rows are ordered by due date only when getBankNature returns 10; otherwise the order
            ' is whatever the database returns.
            If getBankNature() = 10 Then
                SqlStr = SqlStr & " Order By L.DueDate "
            End If

            dtLocker = OpenDataTable(SqlStr, TableName, True)

            ' One clsReport4 instance serves all rows. Val(x & "") turns a DBNull rent, branch or
            ' staff value into 0 before the call, so a NULL LockerRent is passed as 0. The
            ' computed rent overwrites mlRent in the returned table only; nothing is written back
            ' to the database here.
            If dtLocker.Rows.Count > 0 Then
                RepFunc = New clsReport4
                For intRunCount As Integer = 0 To dtLocker.Rows.Count - 1
                    Try
                        mRent = RepFunc.CalcDueRent(dtLocker.Rows(intRunCount)("mlType"), dtLocker.Rows(intRunCount)("mrentDueDt"), Val(dtLocker.Rows(intRunCount)("mlRent") & ""), Val(dtLocker.Rows(intRunCount)("mbrcode") & ""), EndDate, Val(dtLocker.Rows(intRunCount)("mstaff") & ""))

                        dtLocker.Rows(intRunCount)("mlRent") = mRent

                    Catch ex As Exception

                    End Try
                Next
            End If

            Return dtLocker
        Catch ex As Exception
            Throw LANVOVEXError(ex, "LockerApplication", gModuleName, True)
        Finally
            ' Return dtLocker has already captured the table reference before Finally runs, so
            ' clearing the locals here does not change what the caller receives.
            RepFunc = Nothing
            dtLocker = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns customer master rows whose code lies within StCust..EndCust inclusive, excluding
    ''' status 9 (NULL treated as 0). The branch filter applies to the customer's own branchcode.
    ''' Only the three customer dates get optional RegionDate companions.
    ''' </summary>
    Public Function NewDepositRate(ByVal BrCode As Short, ByVal StCust As Double, ByVal EndCust As Double, ByVal StDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim SqlStr As String
        Try
            SqlStr = "select c.Code as mcust, c.CustomerType as mcuttyp, c.Title as mcusttitl, c.Name as mname, c.ShortName as mshtname, " & _
                    "c.BirthDate as mbrthdt, c.AnniversaryDate as manniverdt, c.Sex as msex, c.ResAddress1 as mradd1, " & _
                    "c.ResAddress2 as mradd2, c.ResAddress3 as mradd3, c.ResCity as mrcity, c.ResPin as mrpin, c.ResPhone1 as mrphon1, " & _
                    "c.ResPhone2 as mrphon2, c.ResFax as mrfax, c.Office as moffic, c.Designation as mdesign, c.OfficeAddress1 as moadd1, " & _
                    "c.OfficeAddress2 as moadd2, c.OfficeAddress3 as modd3, c.OffCity as mocity, c.OffPin as mopin, c.OffPhone1 as mophon1, " & _
                    "c.OffPhone2 as mophon2, c.OffFax as mofax, c.EmailID as memil, c.Web as mweb, c.CellPhone as mmobile, c.Membertype as mmemtyp, " & _
                    "c.GroupNo as mfrpno, c.PAN as mpan, c.BSRCode as mbsr, c.Limit as mlmt , c.Category as mcat, c.Country  as mcontry, c.Constitution as mconsti, " & _
                    "c.NRI as mnri, c.Classification as mclass, c.Occupation as mocc, c.Location as mloca, c.Minor as mminor, c.Staff as mstaff, " & _
                    "c.ITCode as mitcode, c.Joint as mjonit, c.PassportNumber as mpassport, c.PassportExpiryDate as mpassexpdt, c.MemberNo as mmemno, " & _
                    "c.NoofShares as msharenos," & _
                    "c.BranchCode as mbrcode "

            If mShowSecondDate = True Then
                SqlStr = SqlStr & " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.BirthDate) as Ombrthdt " & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.AnniversaryDate) as Omanniverdt" & _
                        " , ( Select RegionDate From RegionDatemst Where EnglishDate = c.PassportExpiryDate) as Ompassexpdt "
            Else
                SqlStr = SqlStr & " , '' as Ombrthdt , '' as Omanniverdt , '' as Ompassexpdt "
            End If

            ' With a single table in the FROM clause, the unqualified Status, code and branchcode
            ' columns resolve to customer.
            SqlStr = SqlStr & " from  customer c where " & _
                    GetIsNullForSQL() & "(Status,0) <> 9 and code between " & StCust & " and " & EndCust

            If BrCode <> HOBRANCHCODE Then
                SqlStr = SqlStr & " and branchcode = " & BrCode
            End If
            NewDepositRate = OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewDepositRate", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns loan accounts backed by a surety whose next document renewal date (docnextrendate)
    ''' is strictly before WorkingDate. Each row lists the account holder (customer d, as mname and
    ''' mradd*) alongside the surety (customer c, as sname and sradd*), plus instalment figures from
    ''' LoanDetails.
    ''' </summary>
    Public Function SurityNotice(ByVal BrCode As Short, ByVal CustAcInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Dim SqlStr As String
        Try
            SqlStr = ""
            SqlStr = "select a.auto AS SuretyNo,a.custno as mcust,b.acno aS macno,b.branchcode as mbrcode, d.Name as mname,d.ResAddress1 as mradd1," & _
                      "d.ResAddress2 as mradd2, d.Resaddress3 as mradd3,d.ResCity as mrcity,d.ResPin as mrpin, c.Name as sname,c.ResAddress1 as sradd1," & _
                      "c.ResAddress2 as sradd2, c.Resaddress3 as sradd3,c.ResCity as srcity,c.ResPin as srpin, nextinstdate as instdate,instalmentamount as instamt,instfrequency as instfreq, ld.dueinstalment,ld.paidinstalment, e.CurrencyCode, " & _
                      "dueinstalment as  dueinst ,paidinstalment as paidinst,dueprinciple as princidue, dueinterest As intdue, recprinciple As princirec, recinterest As recint, ld.recCharges as RecChrg,ld.dueCharges as DueChrg, ld.numberofinst "

            ' Only the next instalment date has a RegionDate companion here, exposed as oinstdate.
            If mShowSecondDate = True Then
                SqlStr = SqlStr & " , (Select RegionDate From RegionDateMst where englishdate = nextinstdate ) as oinstdate "
            Else
                SqlStr = SqlStr & " , '' as oinstdate "
            End If

            ' The LEFT OUTER JOIN binds to SuretyAccount, so accounts without a LoanDetails row
            ' are still returned with NULL instalment columns. SuretyMaster.custno links to the
            ' surety customer c, while Accounts.customernumber links to the account holder d.
            ' Accounts with status 9 (NULL as 0) are excluded.
            SqlStr = SqlStr & " from SuretyMaster a,SuretyAccount b left outer join LoanDetails ld on  b.acno=ld.acno ,customer c,Customer d,Accounts e " & _
            "where a.auto=b.suretycode and a.custno=c.code   and e.customernumber=d.code and b.acno=e.acno and " & _
             GetIsNullForSQL() & "(e.status,0)<>9 and a.docnextrendate <'" & GetDateStringForSQL(WorkingDate, False) & "'"
            ' The comparison is case-sensitive: "A" filters on the account number, "C" on the
            ' surety's customer code, and any other value applies no range at all.
            If CustAcInd = "A" Then
                SqlStr = SqlStr & " and b.acno between " & StAcno & " and " & EndAcno
            ElseIf CustAcInd = "C" Then
                SqlStr = SqlStr & " and c.code between " & StAcno & " and " & EndAcno
            End If
            ' Unlike the other reports, the branch test is on the surety master's branch rather
            ' than the account's.
            If BrCode <> HOBRANCHCODE Then
                SqlStr = SqlStr & " and a.branchcode = " & BrCode
            End If
            SurityNotice = OpenDataTable(SqlStr, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SurityNotice", gModuleName, True)
        End Try
    End Function

End Class
