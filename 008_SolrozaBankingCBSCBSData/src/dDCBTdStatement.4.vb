' Builds a Crystal report of loans and limit accounts sorted into six age buckets, grouped by
' account type, loan purpose or priority sector, and returns it as a ReportDocument. The caller's
' code list first goes through BuildCodeList, and its output is pasted into the IN clause of one
' large SQL text built by string concatenation. Each bucket threshold goes into that text through
' Val, and the working date through SQLDATEFORMAT. OpenDataTable runs the text, and only when rows
' come back does clsCallReport load report 11169, bind the table and fill its header text objects.
' The header reads the shared gStrRepHeader, the lookup reads the thread's UI culture, and any
' failure is rethrown with g_modName.
Imports iCBSEnums.Enumerations
Imports Solroza.Banking.CBS.Enums
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Solroza.Banking.CBS.FunctionsAndReports
Imports System.Web.UI
Imports System.Data.OracleClient

Partial Public Class dDCBTdStatement ' CLASS FOR DCB TERM DEPOSITE TABLE

    Inherits clsCommon

#Region " Other Functions "

    ''' <summary>
    ''' Builds report 11169 for the codes in mActype, split into six overdue buckets: option 1
    ''' by account type, 2 by purpose, 3 by priority sector. mUptomonth must hold at least six
    ''' thresholds, otherwise the index error surfaces through LANVOVEXError. Each threshold is read
    ''' with Val, so non-numeric text counts as 0 and "6m" as 6. Buckets two to six take values
    ''' above the previous threshold up to and including their own. With thresholds
    ''' 1,3,6,12,24,36 the third bucket holds 4 to 6, and anything above 36 is in no bucket.
    ''' blnData is only ever set to True, so the caller must clear it first.
    ''' </summary>
    Public Function getAcTypePurposePriority(ByRef blnData As Boolean, ByVal mRptOption As Int16, ByVal mUptomonth() As String, ByVal mActype As String, ByVal mUserId As String, _
    ByVal mTerminalId As Int32, ByVal mBranchId As Integer, ByVal mWorkingDate As Date) As ReportDocument
        ' Holds the report loader. GetReport fills its m_Report, which is the document this method
        ' hands back. The object is created even on paths that end up returning Nothing.
        Dim objReport As New clsCallReport
        ' Replaced wholesale by the table that OpenDataTable returns, so this empty instance is
        ' only a placeholder until the query runs.
        Dim mDTReport As New DataTable
        ' Assigned only in the option 1 branch or in the option 2 and 3 branch inside the Try. Its
        ' text is built entirely by concatenation, so each value pasted into it is a Val result, a
        ' formatted date, one of the fixed column names, GetSubQueryForLang output or
        ' BuildCodeList output.
        Dim strQuery As String
        ' Names the AccountCodes column that links a loan to a purpose or sector code. It is set
        ' from mRptOption before the Try and read only by the option 2 and 3 query, where it
        ' appears after "ad.".
        Dim mColName As String
        ' Lookup kind handed to GetSubQueryForLang together with the UI culture name. Its result
        ' becomes the table aliased b in the option 2 and 3 query, which must expose code and
        ' descr.
        Dim mCodeType As String
        ' Title prefix. The report title becomes this text, then " As On : ", then the working
        ' date, so the trailing space in each prefix yields a double space before "As".
        Dim mText As String

        ' Both start empty, so option 1, which never reads them, leaves them blank.
        mColName = ""
        mCodeType = ""
        ' Receives the current UI culture's name, such as "en-US", which is passed with mCodeType
        ' to GetSubQueryForLang. Option 1 never uses it.
        Dim lstMemName As String = ""
        Dim hiCultureInfo As Globalization.CultureInfo
        ' Taken from CurrentUICulture rather than CurrentCulture, so it follows the thread's
        ' interface language. The title date further down is formatted with CurrentCulture
        ' instead.
        hiCultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
        lstMemName = hiCultureInfo.TextInfo.CultureName

        ' Options 2 and 3 are fixed here, before the Try, while option 1's title is set only
        ' inside the Try. Any other value sets nothing, so mColName and mCodeType stay empty and
        ' mText stays unassigned.
        If mRptOption = 2 Then
            mCodeType = "Purpose"
            ' Option 2 uses "Purpose" both as the lookup kind and as the AccountCodes column, so
            ' the query filters on ad.Purpose.
            mColName = "Purpose"
            mText = "Purpose Wise Report "
        ElseIf mRptOption = 3 Then
            ' Option 3's lookup kind is "Sector" but its AccountCodes column is PrioritySector, so
            ' the two names differ here, unlike option 2.
            mCodeType = "Sector"
            mColName = "PrioritySector"
            mText = "Priority Wise Report "
        End If

        ' Everything that can fail sits inside this block, from parsing the code list to loading
        ' the report. As a result, no exception leaves the method except the one the Catch builds.
        Try
            ' Built inside the Try so a malformed list is reported through LANVOVEXError before
            ' any query text is assembled.
            Dim strCodes As String = BuildCodeList(mActype)
            ' Option 1 reads no lookup table: its rows come from accounts joined to accounttype on
            ' actype = code, and only accounts whose status is not 9 are kept. A listed code with
            ' no such account therefore yields no row at all. DISTINCT reduces the result to one
            ' row per account type, because every other selected column depends only on that type.
            If mRptOption = 1 Then
                ' With thresholds 1,3,6,12,24,36, a loan with 2 instalments due but unpaid lands
                ' in SecNo. A limit account whose Renewaldate lies two calendar months back also
                ' lands in SecNo, because SQL Server datediff(mm, ...) counts month boundaries
                ' crossed rather than elapsed days. A Renewaldate on or after the working date is
                ' excluded from every bucket.
                mText = "AcType Wise Report "
                ' Each of the eighteen bucket columns is a CASE on b.basetype. For basetype 5 it
                ' reads loandetails and buckets by dueinstalment minus Paidinstalment. Otherwise
                ' it reads LimitAccount and buckets by months since Renewaldate. Count columns
                ' count loans or limit rows. Amount columns sum recprinciple minus dueprinciple,
                ' or ClearBalance. Interest columns sum recInterest minus dueInterest, or the
                ' absolute interestind7. SUM over no rows gives NULL while COUNT gives 0, so an
                ' empty bucket shows a blank amount beside a zero count. Loans are tied to a type
                ' through an expression on acno, not through a join to accounts.
                strQuery = "select distinct ac.actype,b.alphacode,b.AccountName, " & _
                                " FirstNo=case when b.basetype=5 then  " & _
                                " (select count(*) from loandetails where Right(left((acno/1000000),7),3)=ac.actype" & _
                                " and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and  " & _
                                "acc.status<>9) and (dueinstalment-Paidinstalment)>=0  " & _
                                "and  (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(0)) & ") " & _
                                " else (select count(*) from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and LimitAccount.status<>9 and ac.status<>9" & _
                                " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>=0 " & _
                                " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(0)) & _
                                " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "') end," & _
                                " firstAmt=case when b.basetype=5 then" & _
                                " (select sum((recprinciple)-(dueprinciple)) " & _
                                " from loandetails where Right(left((acno/1000000),7),3)=ac.actype and" & _
                                " acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                " acc.status<>9) and (dueinstalment-Paidinstalment)>=0 and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(0)) & " ) " & _
                                " else " & _
                                " (select sum(am.ClearBalance) from accountmaster am,accounts acc where am.Acno=acc.Acno and " & _
                                " Acc.actype=ac.actype and Acc.status<>9  and am.acno in (select acno from LimitAccount" & _
                                " where Right(left((acno/1000000),7),3)=ac.actype and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>=0" & _
                                " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & _
                                Val(mUptomonth(0)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end, " & _
                                " firstAmtInt=case when b.basetype=5 then" & _
                                "(select sum((recInterest)-(dueInterest))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype and" & _
                                " acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                " acc.status<>9) and (dueinstalment-Paidinstalment)<= " & Val(mUptomonth(0)) & ") " & _
                                " else (select sum(abs(AM.interestind7)) from AccountMaster AM,Accounts ACC where AM.acno=ACC.Acno and Acc.actype=b.code and Acc.status<>9" & _
                                " and Am.acno in (select acno from LimitAccount" & _
                                 " where Right(left((acno/1000000),7),3)=ac.actype and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & _
                                 Val(mUptomonth(0)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end, " & _
                                 " SecNo=case when b.basetype=5 then " & _
                                 " (select count(*) from loandetails where Right(left((acno/1000000),7),3)=ac.actype and" & _
                                 " acno in (select am.acno from accountmaster am,Accounts Acc where am.acno=acc.acno and " & _
                                 " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(0)) & _
                                 " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(1)) & ") " & _
                                 " else (select count(*) from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,Accounts Acc where am.acno=acc.acno and " & _
                                 " acc.status<>9) and status<>9" & _
                                 " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(0)) & _
                                 " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(1)) & _
                                 " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "') end, SecAmt=case when b.basetype =5 then" & _
                                 " (select sum((recprinciple)-(dueprinciple))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype" & _
                                 " and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                 " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(0)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(1)) & ") " & _
                                 " else " & _
                                 " (select sum(am.ClearBalance) from accountmaster am,accounts acc where am.Acno=acc.Acno and " & _
                                 " Acc.actype=ac.actype and Acc.status<>9  and am.acno in (select acno from LimitAccount" & _
                                 " where Right(left((acno/1000000),7),3)=ac.actype and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & _
                                 Val(mUptomonth(0)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(1)) & _
                                 " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                 " SecAmtInt=case when b.basetype=5 then" & _
                                 " (select sum((recInterest)-(dueInterest))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype and " & _
                                 "acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and  " & _
                                 "acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(0)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(1)) & ") " & _
                                 " else (select sum(abs(AM.interestind7)) from AccountMaster AM,Accounts ACC where AM.acno=ACC.Acno and Acc.actype=b.code and Acc.status<>9 and Am.acno in (select acno from LimitAccount where" & _
                                 " Right(left((acno/1000000),7),3)=ac.actype and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & _
                                 Val(mUptomonth(0)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(1)) & _
                                 " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                 " ThirdNo= case when b.basetype=5 then " & _
                                 " (select count(*) from loandetails where Right(left((acno/1000000),7),3)=ac.actype and" & _
                                 " acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno" & _
                                 " and  acc.status<>9) and" & _
                                 " (dueinstalment-Paidinstalment)>" & Val(mUptomonth(1)) & _
                                 " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(2)) & ") " & _
                                 " else " & _
                                 " (select count(*) from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                 " acc.status<>9) and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(1)) & _
                                 " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(2)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "') end," & _
                                 " ThirdAmt= case when b.basetype=5 then" & _
                                 "(select sum((recprinciple)-(dueprinciple))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and  " & _
                                 "acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(1)) & _
                                 " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(2)) & ") " & _
                                 " else  (select sum(M.ClearBalance) from accountmaster M,Accounts N where M.acno=N.acno and N.actype=ac.actype and N.status<>9  and M.acno in (select acno from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and status<>9" & _
                                 " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(1)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(2)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                 " ThirdAmtInt =case when b.basetype=5 then" & _
                                 " (select sum((recInterest)-(dueInterest))   from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                 " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(1)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(2)) & ") " & _
                                 " else (select sum(abs(AM.interestind7)) from AccountMaster AM,Accounts ACC where AM.Acno=Acc.acno and  Acc.actype=b.code and Acc.status<>9 and Am.acno in" & _
                                 " (select acno from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & _
                                 Val(mUptomonth(1)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(2)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                 " FourNo=case when b.basetype=5 then " & _
                                 " (select count(*) from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                  " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(2)) & _
                                  " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(3)) & ") " & _
                                  " else (select count(*) from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(2)) & _
                                  " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(3)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "') end," & _
                                  " FourAmt=case when b.basetype=5 then" & _
                                  " (select sum((recprinciple)-(dueprinciple))  from loandetails where (Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                  " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(2)) & _
                                  " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(3)) & ") )" & _
                                  " else  (select sum(M.ClearBalance) from accountmaster M,Accounts N where M.acno=N.acno and  N.actype=ac.actype and N.status<>9  and M.acno in (select acno from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and status<>9" & _
                                  " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(2)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(3)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                  " FourAmtInt=case when b.baseType=5 then" & _
                                  " (select sum((recInterest)-(dueInterest))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(2)) & _
                                  "  and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(3)) & ") " & _
                                  " else (select sum(abs(AM.interestind7)) from  AccountMaster AM,Accounts ACC where AM.Acno=Acc.acno and  Acc.actype=b.code and Acc.status<>9 and am.acno in (select acno from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & _
                                  Val(mUptomonth(2)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(3)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                  " FiveNo=case when b.basetype=5 then " & _
                                  " (select count(*) from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and  " & _
                                   "acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(3)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(4)) & ") " & _
                                   "else (select count(*) from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(3)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(4)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "') end," & _
                                   " FiveAmt=case when b.basetype=5 then" & _
                                   " (select sum((recprinciple)-(dueprinciple)) from loandetails where (Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(3)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(4)) & ")) " & _
                                   " else  (select sum(M.ClearBalance) from accountmaster M,Accounts N where M.acno=N.acno and  N.actype=ac.actype and N.status<>9   and M.acno in (select acno from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and status<>9" & _
                                   " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(3)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(4)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                   " FiveAmtInt=case when b.basetype=5 then" & _
                                   " (select sum((recInterest)-(dueInterest))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(3)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(4)) & ") " & _
                                   " else (select sum(abs(AM.interestind7)) from AccountMaster AM,Accounts ACC where AM.Acno=Acc.acno and  Acc.actype=b.code and Acc.status<>9 and am.acno in (select acno from LimitAccount" & _
                                   " where Right(left((acno/1000000),7),3)=ac.actype and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(3)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(4)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                   " SixNo=case when b.basetype=5 then " & _
                                   " (select count(*) from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(4)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(5)) & ") " & _
                                   " else (select count(*) from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(4)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(5)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "') end," & _
                                   " SixAmt=case when b.basetype=5 then " & _
                                   "(select sum((recprinciple)-(dueprinciple))  from loandetails where (Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and  " & _
                                   "acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(4)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(5)) & ")) " & _
                                   " else  (select sum(M.ClearBalance) from accountmaster M,Accounts N where M.acno=N.acno and  N.actype=ac.actype and N.status<>9  and M.acno in (select acno from LimitAccount" & _
                                   " where Right(left((acno/1000000),7),3)=ac.actype and status<>9 and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & Val(mUptomonth(4)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(5)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end," & _
                                   " SixAmtInt=case when b.baseType=5 then" & _
                                   " (select sum((recInterest)-(dueInterest))  from loandetails where Right(left((acno/1000000),7),3)=ac.actype and acno in (select am.acno from accountmaster am,accounts acc where am.acno=acc.acno and " & _
                                   " acc.status<>9) and (dueinstalment-Paidinstalment)>" & Val(mUptomonth(4)) & " and (dueinstalment-Paidinstalment)<=" & Val(mUptomonth(5)) & ") " & _
                                   " else (select sum(abs(AM.interestind7)) from AccountMaster AM,Accounts ACC where AM.Acno=Acc.acno and  Acc.actype=b.code and status<>9 and am.acno in (select acno" & _
                                   " from LimitAccount where Right(left((acno/1000000),7),3)=ac.actype and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')>" & _
                                   Val(mUptomonth(4)) & " and datediff(mm,Renewaldate,'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')<=" & Val(mUptomonth(5)) & " and Renewaldate<'" & CStr(mWorkingDate.ToString(SQLDATEFORMAT(False))) & "')) end ," & _
                                   " b.basetype " & _
                                   " from accountmaster a,accounttype b,accounts ac where ac.actype=b.code " & _
                                   " And ac.Status <> 9  " & _
                                   "and  ac.actype in (" & strCodes & " ) " & _
                                   " order by ac.actype"
            ElseIf mRptOption = 2 Or mRptOption = 3 Then
                ' One row per code from the lookup that GetSubQueryForLang returns, which must
                ' expose code and descr. descr fills both alphacode and AccountName so the
                ' same report fields serve every option. Only loandetails is read, so limit
                ' accounts never appear in these reports. Loans are matched to a code through
                ' the AccountCodes column named by mColName, which is pasted into the text
                ' as-is. The first bucket takes values up to the first threshold. The
                ' amount sums skip loans whose difference is zero but the counts do not, so a
                ' bucket can show a count with no amount. Unlike option 1, there is no
                ' basetype column.
                strQuery = "select b.code as actype,b.descr as alphacode,b.descr as AccountName, " & _
                                       " FirstNo=(select count(*) from loandetails where" & _
                                       " acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno" & _
                                       " and AM.Acno=AD.Acno and ad." & mColName & "= b.code and Acc.status<>9 )" & _
                                       " and (DueInstalment-Paidinstalment)<= " & Val(mUptomonth(0)) & ") , " & _
                                       " firstAmt=((select sum((recprinciple)-(dueprinciple))" & _
                                       " from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno" & _
                                       " and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(0)) & _
                                       "  and (recprinciple+reccharges)-(dueprinciple+duecharges)<>0 )), " & _
                                       " firstAmtInt=((select sum((recInterest)-(dueInterest))" & _
                                       " from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno" & _
                                       " and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(0)) & _
                                       "  and (recInterest)-(dueInterest)<>0 )), SecNo=(select count(*) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where " & _
                                       "AM.Acno=Acc.Acno and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(0)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(1)) & "  ) , " & _
                                       "  SecAmt=((select sum((recprinciple)-(dueprinciple))  from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) " & _
                                       " and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(0)) & " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(1)) & _
                                       "  and (recprinciple+reccharges)-(dueprinciple+duecharges)<>0  )), " & _
                                       " SecAmtInt=((select sum((recInterest)-(dueInterest)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) " & _
                                       " and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(0)) & " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(1)) & _
                                       "  and (recInterest)-(dueInterest)<>0  )), " & _
                                       " ThirdNo=(select count(*) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) " & _
                                       "and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(1)) & " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(2)) & "  ), " & _
                                       "  ThirdAmt=((select sum((recprinciple)-(dueprinciple)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(1)) & " " & _
                                       "and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(2)) & "  and (recprinciple+reccharges)-(dueprinciple+duecharges)<>0 )), " & _
                                       "ThirdAmtInt=((select sum((recInterest)-(dueInterest)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(1)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(2)) & "  and (recInterest)-(dueInterest)<>0 )), " & _
                                       "  FourNo=(select count(*) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 )" & _
                                       " and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(2)) & " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(3)) & "  )," & _
                                       " fourAmt=((select sum((recprinciple)-(dueprinciple)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(2)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(3)) & " and (recprinciple+reccharges)-(dueprinciple+duecharges)<>0  )), " & _
                                       " fourAmtInt=((select sum((recInterest)-(dueInterest)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(2)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(3)) & " and (recInterest)-(dueInterest)<>0  )), " & _
                                       " FiveNo=(select count(*) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(3)) & _
                                       "and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(4)) & "   ) , " & _
                                       "  fiveAmt=((select sum((recprinciple)-(dueprinciple)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(3)) & _
                                       "and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(4)) & "  and (recprinciple+reccharges)-(dueprinciple+duecharges)<>0 )), " & _
                                       "  fiveAmtInt=((select sum((recInterest)-(dueInterest)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(3)) & _
                                       "and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(4)) & "  and (recInterest)-(dueInterest)<>0 )), " & _
                                       "  SixNo= (select count(*) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(4)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(5)) & "   ) , " & _
                                       "SixAmt=((select sum((recprinciple)-(dueprinciple)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(4)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(5)) & "  and (recprinciple+reccharges)-(dueprinciple+duecharges)<>0 )), " & _
                                       "  SixAmtInt=((select sum((recInterest)-(dueInterest)) from loandetails where acno in (select AM.acno from accountmaster AM,Accounts Acc,AccountCodes AD where AM.Acno=Acc.Acno " & _
                                       "and AM.Acno=AD.Acno and ad." & mColName & "= b.code and  ACC.status<>9 ) and (dueInstalment-Paidinstalment)>" & Val(mUptomonth(4)) & _
                                       " and (dueInstalment-Paidinstalment)<=" & Val(mUptomonth(5)) & "  and (recInterest)-(dueInterest)<>0 ))  " & _
                                       " from " & GetSubQueryForLang(mCodeType, lstMemName) & " b where b.code in (" & strCodes & ") " & _
                                       " group by b.code,b.descr  order by b.code"
            End If
            ' The whole statement goes to the database in one call, with the thresholds and the
            ' date repeated across dozens of subqueries. A bad column name or lookup text fails
            ' here and is passed to the Catch.
            mDTReport = OpenDataTable(strQuery, "", True)

            ' When there are no rows, no report is loaded and Nothing is returned, with blnData
            ' left as the caller set it.
            If mDTReport.Rows.Count > 0 Then
                ' If GetReport returns False, neither Return runs and the function falls off its
                ' end. In Visual Basic this returns Nothing for a reference type, again without
                ' touching blnData.
                If objReport.GetReport(11169, EnumClass.RptFileTypeEnum.Rpt, True) Then
                    ' Binds the query's rows to the report's first table, so the report's fields
                    ' must match the selected column names, such as actype, alphacode,
                    ' AccountName, FirstNo and SixAmtInt. Options 2 and 3 supply the same names
                    ' through their aliases.
                    objReport.m_Report.Database.Tables(0).SetDataSource(mDTReport)
                    ' The date uses the fixed pattern dd/MM/yyyy. In that pattern "/" is replaced
                    ' by the current culture's date separator, so day and month are always two
                    ' digits but the separator can vary by culture.
                    CType(objReport.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), TextObject).Text = mText & " As On : " & mWorkingDate.ToString("dd/MM/yyyy")
                    ' gStrRepHeader is shared state read at this moment, so whatever value it
                    ' holds when the report is built appears on it as the branch line.
                    CType(objReport.m_Report.ReportDefinition.ReportObjects("txtBrName"), TextObject).Text = gStrRepHeader
                    ' User and terminal are joined with " / ", so user "u1" at terminal 3 shows as
                    ' "u1 / 3".
                    CType(objReport.m_Report.ReportDefinition.ReportObjects("txtUserId"), TextObject).Text = mUserId & " / " & mTerminalId
                    ' Always blanked, so no text stored in that object of the report file reaches
                    ' the output.
                    CType(objReport.m_Report.ReportDefinition.ReportObjects("txtSelection"), TextObject).Text = ""
                    ' This is the only place the flag changes, and only after the report is fully
                    ' prepared, so True here always comes with a returned document.
                    blnData = True
                    ' Returns the loaded document itself; the clsCallReport wrapper that loaded it
                    ' goes out of scope here.
                    Return objReport.m_Report
                End If
            Else
                ' Reached only when the query returned no rows; the report file is never opened on
                ' this path.
                Return Nothing
            End If
        Catch ex As Exception
            ' Every failure leaves through LANVOVEXError with this method's name and g_modName,
            ' including a bad code list, a short threshold array or a database error. The
            ' caller sees whatever exception LANVOVEXError builds, not the original.
            Throw LANVOVEXError(ex, "getAcTypePurposePriority", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Turns the caller's comma-separated code list into the text placed inside both queries'
    ''' IN (...) clauses. Each item must be a whole number or a single-quoted string. Anything
    ''' else throws ArgumentException, including the empty item produced by an empty list or a
    ''' trailing comma, and the caller's Catch passes it on through LANVOVEXError.
    ''' </summary>
    Private Function BuildCodeList(ByVal codes As String) As String
        ' Items keep the caller's order and duplicates are not removed. For example, "101,101"
        ' stays "101,101" in the IN clause, which SQL treats the same as a single entry.
        Dim items As New System.Collections.Generic.List(Of String)
        ' Splitting happens before any quote handling. A quoted code that contains a comma, such
        ' as 'a,b', therefore splits into 'a and b', and neither part passes the checks below.
        For Each part As String In codes.Split(","c)
            ' Trimming lets " 101 , 'x' " be accepted. Spaces inside the quotes are kept, since
            ' only the outer item is trimmed.
            Dim item As String = part.Trim()
            Dim number As Long
            ' The length test stops a lone ' from counting as both opening and closing quote. The
            ' inner text is first collapsed, then every quote is doubled, so quotes come out
            ' doubled exactly once whether or not the caller escaped them. For example, 'a''b' and
            ' 'a'b' both become 'a''b'.
            If item.Length >= 2 AndAlso item.StartsWith("'") AndAlso item.EndsWith("'") Then
                items.Add("'" & item.Substring(1, item.Length - 2).Replace("''", "'").Replace("'", "''") & "'")
            ElseIf Long.TryParse(item, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, number) Then
                ' The trimmed text itself is kept, not the parsed number, so "007" and "+7" go
                ' into the SQL exactly as written.
                items.Add(item)
            Else
                ' Also reached for text such as abc, for an unmatched quote such as 'abc, and for
                ' a double-quoted "abc". The parameter name given is "codes".
                Throw New ArgumentException("Invalid code list.", "codes")
            End If
        Next
        ' Items are joined with bare commas, so " 101 , 'x' " becomes "101,'x'". An empty list
        ' always throws above, so the returned text is never empty.
        Return String.Join(",", items.ToArray())
    End Function

#End Region

End Class
