' Reads and writes society-member account data for dividend distribution, building SQL text and
' running it through the inherited OpenDataTable, ExecuteScalar and ExecuteQuery helpers. Where
' Oracle and the other database type differ in syntax, the method picks its SQL by DBType.
' Accounts are linked through societymember and societyacno, and limitaccount supplies the
' resolution number that groups accounts for a distribution. InsertIntoTrnDividendDtl writes a
' batch of dividend rows keyed by batch and scroll, which TrnSocietyDividendData reads back by the
' same pair. Every method rethrows failures through LANVOVEXError with gModuleName.
Option Strict Off
Option Explicit On
Imports System.Data.OracleClient
Public Class dTranSociety
    Inherits DataCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in each catch block so that raised errors identify this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTranSociety"
    Public Function GetRecord(ByVal sQuery As String) As DataTable
        Try
            Dim sSQL As String = sQuery
            ' Runs the caller's text unchanged, so the caller must supply SQL that is valid for
            ' the active database.
            GetRecord = OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetResolutionNumber(ByVal dblAcno As Double) As DataTable
        Try
            ' GetIsNullForSQL supplies the null-replacement function for the active database, so a
            ' missing resolutionno comes back as empty text; resolutiondate is returned as stored.
            Return OpenDataTable("select " & GetIsNullForSQL() & "(resolutionno,'') as resolutionno,resolutiondate from limitaccount where acno =" & dblAcno, "limitaccount")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetResolutionNumber", gModuleName, True)
        End Try
    End Function
    Public Function GetMemberAcList(ByVal dblAcno As Double) As DataTable
        Try
            ' Descr joins the account number and name with a dash, e.g. acno 1001 named Ram gives
            ' "1001-Ram". A null status counts as 0, so only rows with status 9 are dropped.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                Return OpenDataTable("select AcNo,Name,cast(acno as varchar2(20)) || '-' || nvl(name,'') Descr from accounts where societyacno =" & dblAcno & " and nvl(status,0) <> 9", "limitaccount")
            Else
                Return OpenDataTable("select AcNo,Name,cast(acno as varchar) +'-'+ isnull(name,'') Descr from accounts where societyacno =" & dblAcno & " and " & GetIsNullForSQL() & "(status,0) <> 9", "limitaccount")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMemberAcList", gModuleName, True)
        End Try
    End Function
    Public Function GetDistAcList(ByVal mCustNo As Double, ByVal ResolutionNumber As String) As DataTable
        Dim sSQL As String = ""
        Dim sLangCode As String
        Try
            ' The UI culture name is matched against purpose.langid, so descriptions come back in
            ' the current language; "EN-US" is used when the culture name is empty.
            sLangCode = Threading.Thread.CurrentThread.CurrentUICulture.TextInfo.CultureName.Trim
            If String.IsNullOrEmpty(sLangCode) Then
                sLangCode = "EN-US"
            End If
            ' Descr reads as purpose, alpha code and account number, e.g. "Dividend (SOC - 1001)".
            ' Inner joins drop accounts lacking account codes, a purpose row in this language or a
            ' limit row with this resolution number. Quotes in the resolution number are doubled,
            ' while the numeric customer number is concatenated directly.
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = " Select m.acno, trim(p.descr) || ' (' || trim(t.alphacode) || ' - ' || trim(trim(cast(m.acno  as varchar2(20)))) || ')' as Descr  " & _
                       " from Accounts M, AccountCodes c,AccountType T, Purpose P,limitaccount l where M.AcType = T.Code  and c.acno=m.acno  " & _
                       " and c.purpose = p.code and M.CustomerNumber = " & mCustNo & " and p.langid ='" & sLangCode & "' and l.acno=m.acno and l.ResolutionNo='" & ResolutionNumber.ToString().Trim().Replace("'", "''") & "'" & _
                       " and m.societymember = 1 "
            Else
                sSQL = " Select m.acno, rtrim(p.descr) + ' (' + rtrim(t.alphacode) + ' - ' + ltrim(rtrim(cast(m.acno  as char))) + ')' as Descr  " & _
                       " from Accounts M, AccountCodes c,AccountType T, Purpose P,limitaccount l where M.AcType = T.Code  and c.acno=m.acno  " & _
                       " and c.purpose = p.code and M.CustomerNumber = " & mCustNo & " and p.langid ='" & sLangCode & "' and l.acno=m.acno and l.ResolutionNo='" & ResolutionNumber.ToString().Trim().Replace("'", "''") & "'" & _
                       " and m.societymember = 1 "
            End If
            Return OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistAcList", gModuleName, True)
        End Try
    End Function
    Public Function GetSocietyAcList(ByVal ResolutionNumber As String) As DataTable
        Try
            ' Calling Trim on a Nothing argument throws, and the error is rethrown through
            ' LANVOVEXError. With a resolution number, the WHERE test on l.ResolutionNo keeps only
            ' accounts whose limit row carries that number. Otherwise, every distinct name and
            ' customer pair of society members is returned.
            If ResolutionNumber.Trim() <> "" Then
                Return OpenDataTable("select distinct a.name,a.CustomerNumber from  AccountType at, accounts a" & _
                                    " left outer join limitaccount l  on a.acno =l.acno  where at.code=a.actype and at.currencycode=a.currencycode and a.societymember = 1 and l.ResolutionNo='" & ResolutionNumber.Replace("'", "''") & "' order by name")
            Else
                Return OpenDataTable("select distinct a.name,a.CustomerNumber from  AccountType at, accounts a" & _
                                    " where at.code=a.actype and at.currencycode=a.currencycode and a.societymember = 1  order by a.name")
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSocietyAcList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns both values packed into one string joined by '*', with nulls read as 0. For example,
    ''' IsDirectSociety 1 and MemberDividendGLAcNo 0 give "1*0", which the caller must split.
    ''' </summary>
    Public Function GetDirectSociety(ByVal acno As Double) As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                Return ExecuteScalar("select cast(nvl(IsDirectSociety,0) as varchar2(10)) || '*' || cast(nvl(MemberDividendGLAcNo,0) as varchar2(20)) " & _
                                      " from accounts a,accounttype ac where a.basetype = ac.basetype " & _
                                      " and a.actype = ac.code and nvl(a.Status,0) <> 9 and acno=" & acno)
            Else
                Return ExecuteScalar("select cast(isnull(IsDirectSociety,0) as varchar) +'*'+ cast(isnull(MemberDividendGLAcNo,0) as varchar) " & _
                                      " from accounts a,accounttype ac where a.basetype = ac.basetype " & _
                                      " and a.actype = ac.code and " & GetIsNullForSQL() & "(a.Status,0) <> 9 and acno=" & acno)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDirectSociety", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' strInsert holds records separated by "**", each with 11 comma-separated fields in this
    ''' order: batch number, scroll id, limit id, amount, resolution number, rate, date, member
    ''' acno, society acno, year, particulars. A comma inside any field shifts the later fields, and
    ''' a record with fewer than 11 fields throws. Val turns non-numeric text into 0.
    ''' </summary>
    Public Function InsertIntoTrnDividendDtl(ByVal strInsert As String) As Short
        Dim sSQL As String = ""
        Dim objTrnSociety As New dTranSociety
        Dim dblAmount As Decimal
        Dim lngRes, lngTdBatchNumber, lngScrollId, lnglimitId As Long
        Try
            Dim dblRate As Double
            Dim strYear, strResolutionno, strParticulars As String
            Dim lngMemberAcno, lngSocietyAcno As Long
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' All records go into one anonymous PL/SQL block, which lets the AutoId variable
                ' be reused for each insert.
                sSQL &= "Declare AutoId int; Begin "
                For Each str As String In Split(strInsert, "**")
                    Dim strInsUpdArr() As String = Split(str, ",")
                    lngTdBatchNumber = Val(strInsUpdArr(0))
                    lngScrollId = Val(strInsUpdArr(1))
                    lnglimitId = Val(strInsUpdArr(2))
                    dblAmount = Val(strInsUpdArr(3))
                    strResolutionno = strInsUpdArr(4)
                    dblRate = Val(strInsUpdArr(5))
                    ' GetDateStringForSQL formats the date text before it is placed in quotes in
                    ' the statement.
                    Dim DateValue As String = GetDateStringForSQL(strInsUpdArr(6), False)
                    lngMemberAcno = Val(strInsUpdArr(7))
                    lngSocietyAcno = Val(strInsUpdArr(8))
                    strYear = strInsUpdArr(9)
                    strParticulars = strInsUpdArr(10)

                    ' The next id is computed just before each insert, so records in one batch get
                    ' consecutive ids. For example, if the table max is 40, two records get 41 and
                    ' 42; an empty table starts at 1.
                    sSQL &= "select nvl(max(autoid),0) + 1 into AutoId from TrnDividendDtl;"
                    ' The positional VALUES list depends on the column order of TrnDividendDtl.
                    ' Amount and rate are written with the invariant culture, so 100.5 stays
                    ' "100.5" whatever the thread culture.
                    sSQL &= "Insert into TrnDividendDtl values(AutoId," & lngTdBatchNumber & "," & lngScrollId & "," & lnglimitId & "," & dblAmount.ToString(Globalization.CultureInfo.InvariantCulture)
                    sSQL &= ",'" & strResolutionno.Replace("'", "''") & "'," & dblRate.ToString(Globalization.CultureInfo.InvariantCulture) & ",'" & DateValue & "'," & lngMemberAcno & "," & lngSocietyAcno & _
                                                   ",'" & strYear.Replace("'", "''") & "','" & strParticulars.Replace("'", "''") & "');"
                Next
                sSQL &= " End;"
            Else
                ' Builds the same inserts as one T-SQL batch, with @AutoId declared once and
                ' reassigned per record.
                sSQL &= "Declare @AutoId bigint;"
                For Each str As String In Split(strInsert, "**")
                    Dim strInsUpdArr() As String = Split(str, ",")
                    lngTdBatchNumber = Val(strInsUpdArr(0))
                    lngScrollId = Val(strInsUpdArr(1))
                    lnglimitId = Val(strInsUpdArr(2))
                    dblAmount = Val(strInsUpdArr(3))
                    strResolutionno = strInsUpdArr(4)
                    dblRate = Val(strInsUpdArr(5))
                    Dim DateValue As String = GetDateStringForSQL(strInsUpdArr(6), False)
                    lngMemberAcno = Val(strInsUpdArr(7))
                    lngSocietyAcno = Val(strInsUpdArr(8))
                    strYear = strInsUpdArr(9)
                    strParticulars = strInsUpdArr(10)

                    ' Uses the same max-plus-one numbering as the Oracle branch, with
                    ' GetIsNullForSQL making an empty table start at 1.
                    sSQL &= "select @AutoId = " & GetIsNullForSQL() & "(max(autoid),0)+1 from TrnDividendDtl;"
                    sSQL &= "Insert into TrnDividendDtl values(@AutoId," & lngTdBatchNumber & "," & lngScrollId & "," & lnglimitId & "," & dblAmount.ToString(Globalization.CultureInfo.InvariantCulture)
                    sSQL &= ",'" & strResolutionno.Replace("'", "''") & "'," & dblRate.ToString(Globalization.CultureInfo.InvariantCulture) & ",'" & DateValue & "'," & lngMemberAcno & "," & lngSocietyAcno & _
                                                   ",'" & strYear.Replace("'", "''") & "','" & strParticulars.Replace("'", "''") & "');"
                Next
            End If
            ' All records are sent in a single ExecuteQuery call. The Long result is implicitly
            ' narrowed to Short on return.
            lngRes = ExecuteQuery(sSQL)
            Return lngRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertIntoTrnDividendDtl", gModuleName, True)
        Finally
            sSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inner joins require the account to have rows in accounttype, accountmaster, limitaccount and
    ''' loandetails, plus authorised = 0 and status other than 9. societymember must equal
    ''' socMember, which defaults to 0. Amount is returned as zero for every row. Balance is clear
    ''' balance + drawing power + shadow credit − shadow debit, e.g. 1000 + 500 + 200 − 50 = 1650.
    ''' </summary>
    Function GetMemberDetails(ByVal acno As Long, Optional ByVal socMember As Short = 0) As DataTable
        Dim sSQL As String = ""
        Try
            sSQL = " select a.Acno,a.Name,0.00 as Amount,l.Amount as limit,l.DrawingPower as DrPower," & _
                       "l.SanctionDate as Limitdate,RenewalDate as LimitRenewDate, " & _
                       " (c.ClearBalance + l.drawingPower + c.shadowcr-c.shadowdr) as Balance , " & _
                       " (c.ClearBalance + c.PendingClg + c.AccumulatedInt + c.PenalAccumulatedInt) as WorkingBal , " & _
                       " ld.InstalmentAmount as InstAmount, ld.firstinstdate as FirstInstDate,ld.nextinstdate as NextInstDate," & _
                       "ld.loanmaturitydate as LoanMatDate,ld.principle as Principle,l.resolutionno,l.resolutiondate " & _
                       " from   Accounts a,accounttype b,accountmaster c,limitaccount L,loandetails LD   " & _
                       "where(a.acno Is Not null And a.actype = b.code And a.acno = c.acno And a.acno = l.acno And a.acno = ld.acno And a.societymember = " & socMember & ") " & _
                       " and a.authorised=0 and a.status <> 9  " & _
                       " and a.acno= " & acno
            GetMemberDetails = OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMemberDetails", gModuleName, True)
        End Try
    End Function
    Public Function RollBackDailyEntry(ByVal tdBatchNo As Long, ByVal ScrollId As Long) As Boolean
        Try
            ' Marks the daily transaction rows for this scroll and batch with status 1. The count
            ' from ExecuteQuery is ignored, so True is returned even when no row matched.
            ExecuteQuery("update Dailytransactions set status=1 where ScrollId=" & ScrollId & " and TdBatchNumber=" & tdBatchNo)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RollBackDailyEntry", gModuleName, True)
        End Try
    End Function
    Public Function TrnSocietyDividendData(ByVal tdBatchNo As Long, ByVal ScrollId As Long) As DataTable
        Try
            ' Reads back the dividend rows stored by InsertIntoTrnDividendDtl for one batch and
            ' scroll, resolving society and member names through per-row subqueries on accounts.
            Return OpenDataTable("select (select name from accounts where acno = t.SocietyAcNo) DistrictBankNm, " & _
                                 " (select name from accounts where acno = MemberAcNo) MemberNm,Amount,Rate,Year,trnDate,Resolutionno,particulars " & _
                                 " from  trndividenddtl t where t.ScrollId=" & ScrollId & " and t.TdBatchNumber=" & tdBatchNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "TrnSocietyDividendData", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns distinct trimmed names of accounts with societymember 2 whose societyacno belongs to
    ''' a societymember 1 account of the given customer. This is a two-level lookup from the
    ''' customer to their society accounts and then to the members under them.
    ''' </summary>
    Function GetDistrictMemberList(ByVal customerNo As Long) As DataTable
        Dim sSQL As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                sSQL = "select distinct trim(name) name from accounts where societymember=2 and societyacno in (select acno from accounts where societymember=1 and customernumber=" & customerNo & ")"
            Else
                sSQL = "select distinct ltrim(rtrim(name)) name from accounts where societymember=2 and societyacno in (select acno from accounts where societymember=1 and customernumber=" & customerNo & ")"
            End If
            GetDistrictMemberList = OpenDataTable(sSQL)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistrictMemberList", gModuleName, True)
        End Try
    End Function
End Class
