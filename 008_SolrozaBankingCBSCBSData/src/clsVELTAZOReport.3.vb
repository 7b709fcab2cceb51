' Builds SQL text for lookup, scratch-table and report queries, runs it through the inherited
' OpenDataTable and ExecuteQuery helpers, and hands the resulting DataTables to callers or to
' Crystal Reports layouts loaded by clsCallReport. The per-user report tables are read and cleared
' by user id. The control form register builds its own temporary table named after the terminal,
' reads it back and drops it. The two statement methods bind rows that must already sit in
' VELTAZO4_Report or VELTAZO5_Report for the user. Every method wraps failures with LANVOVEXError,
' passing the method name, and the SQL branches on the shared DBType setting.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.ReportDesignStructures

Partial Public Class clsVELTAZOReport
    Inherits clsCommon


    ''' <summary>
    ''' Returns the Description of the inpaparameter row whose Code equals mBlank, or "" when no row
    ''' matches. Only the first row is read if several share the code.
    ''' </summary>
    Public Function GetClassification(Optional ByVal mBlank As Integer = -1) As String
        Try

            Dim StrSql As String
            Dim dtTemp As DataTable
            ' The code is appended unquoted as a number, so the default of -1 produces "where
            ' Code=-1".
            StrSql = "Select Description from inpaparameter where Code=" & mBlank

            dtTemp = New DataTable
            ' OpenDataTable returns its own table, which replaces the empty one created just
            ' above.
            dtTemp = OpenDataTable(StrSql, "", True)
            If dtTemp.Rows.Count > 0 Then
                GetClassification = dtTemp.Rows(0).Item("Description")
            Else
                GetClassification = ""
            End If
        Catch ex As Exception
            ' Errors are not swallowed: they are wrapped with the method and module names and
            ' rethrown, as in every method of this class.
            Throw LANVOVEXError(ex, "GetClassification", g_modName, True)
        End Try

    End Function


    ''' <summary>
    ''' Returns CODE/DESCR pairs from PRSTATISTICS for a picker. When mBlank is True, UNION ALL adds
    ''' one extra row with CODE 0 and an empty DESCR, so the caller can offer a blank choice.
    ''' </summary>
    Public Function FillStaticCombo(Optional ByVal mBlank As Boolean = True) As DataTable
        Try
            Dim StrSql As String
            If mBlank = False Then
                StrSql = "SELECT CODE, DESCR FROM PRSTATISTICS  Order By Code"
            Else
                StrSql = "SELECT CODE, DESCR FROM PRSTATISTICS UNION ALL "
                ' Oracle will not run a SELECT without a FROM clause, so the blank row selects
                ' from Dual there. The other dialect takes a bare SELECT. In both, the trailing
                ' Order By sorts the whole union, so code 0 sorts ahead of code 1.
                If DBType = DataBaseTypeEnum.ORACLE Then
                    StrSql = StrSql & "SELECT 0 As CODE,'' As DESCR From Dual Order By Code"
                Else
                    StrSql = StrSql & "SELECT 0 As CODE,'' As DESCR Order By Code"
                End If
            End If
            FillStaticCombo = OpenDataTable(StrSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillStaticCombo", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the ParentTable column of the PRSTATISTICS row with code mCode and assigns it to the
    ''' function result. When no row matches, nothing is assigned and the result keeps its default
    ''' of False.
    ''' </summary>
    Public Function GetPRStatTableName(ByVal mCode As Short) As Boolean
        Try
            Dim StrSQL As String
            StrSQL = "SELECT ParentTable FROM PRSTATISTICS WHERE CODE=" & mCode
            Dim dtPRName As New DataTable
            dtPRName = OpenDataTable(StrSQL, "", True)
            If dtPRName.Rows.Count > 0 Then
                GetPRStatTableName = dtPRName.Rows(0).Item("ParentTable")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPRStatTableName", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the FieldName column of the PRSTATISTICS row with code mCode and assigns it to the
    ''' function result. When no row matches, the result stays False.
    ''' </summary>
    Public Function GetPRStatFieldName(ByVal mCode As Short) As Boolean
        Try
            Dim StrSQL As String
            StrSQL = "SELECT FieldName FROM PRSTATISTICS WHERE CODE=" & mCode
            Dim dtFLDName As New DataTable
            dtFLDName = OpenDataTable(StrSQL, "", True)
            If dtFLDName.Rows.Count > 0 Then
                GetPRStatFieldName = dtFLDName.Rows(0).Item("FieldName")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPRStatFieldName", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Loads one user's rows from a named report table, picking a fixed column list for each known
    ''' table. An unrecognised name leaves strQuery unset, which VB compares equal to "". In that
    ''' case no query runs and the function returns Nothing.
    ''' </summary>
    Public Function OpenReportTable(ByVal strTableName As String, ByVal UserId As String) As DataTable
        Try
            Dim strQuery As String
            ' Doubling single quotes lets the id sit inside the quoted SQL literal: ab'c becomes
            ' ab''c.
            UserId = Replace(UserId, "'", "''")
            ' Both sides go through UCase, so the match ignores case: "veltazo4_report" selects
            ' the VELTAZO4_Report branch.
            Select Case UCase(strTableName)
                Case UCase("PRStatistics")
                    strQuery = "Select Code, Descr, ParentTable, FieldName, BaseType from PRStatistics Where UserId ='" & UserId & "'"
                Case UCase("LBR3Report")
                    strQuery = "Select Auto ,Groups ,Selection ,SrNo , Perticular, Code, AcType, StaticCode, Static, AcNumber, Amount, AsOnDate, AmountIn, UserID from LBR3Report Where UserId ='" & UserId & "'"
                Case UCase("LBR3PartA")
                    strQuery = "Select Auto ,Groups ,Selection ,SrNo ,Perticular ,Code ,AcType ,StaticCode ,Static ,AcNumber ,Amount ,AsOnDate ,AmountIn ,UserID from LBR3PartA Where UserId ='" & UserId & "'"
                ' This table carries one account column (AcNumber1) and four amount columns
                ' (Amount1 to Amount4). The 6, 7 and 8 tables instead repeat AcNumber/Amount pairs
                ' two, three and four times.
                Case UCase("VELTAZO4_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcType, StaticCode, Static, AcNumber1, Amount1, Amount2, Amount3, Amount4, AsOnDate, AmountIn, UserID from VELTAZO4_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO5_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcType, StaticCode, Static, AcNumber, Amount, AsOnDate, AmountIn, UserID from VELTAZO5_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO6_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcType, StaticCode, Static, AcNumber1, Amount1, AcNumber2, Amount2, AsOnDate, AmountIn, UserID from VELTAZO6_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO7_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcType, StaticCode, Static, AcNumber1, Amount1, AcNumber2, Amount2, AcNumber3, Amount3, AsOnDate, AmountIn, UserID from VELTAZO7_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO8_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcType, StaticCode, Static, AcNumber1, Amount1, AcNumber2, Amount2, AcNumber3, Amount3, AcNumber4, Amount4, AsOnDate, AmountIn, UserID from VELTAZO8_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO14_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcType, StaticCode, Static, AcNumber, Amount, AsOnDate, AmountIn, UserID from VELTAZO14_Report Where UserId ='" & UserId & "'"
                ' Tables 18 and 19 carry four entry counts with four amounts. They have no AcType,
                ' StaticCode or Static columns.
                Case UCase("VELTAZO18_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcNumber, NoOfEntry1, NoOfEntry2, NoOfEntry3, NoOfEntry4, Amount1, Amount2, Amount3, Amount4, AsOnDate, AmountIn, UserID from VELTAZO18_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO19_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcNumber, NoOfEntry1, NoOfEntry2, NoOfEntry3, NoOfEntry4, Amount1, Amount2, Amount3, Amount4, AsOnDate, AmountIn, UserID from VELTAZO19_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO23_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcNumber, Amount, AsOnDate, AmountIn, UserID from VELTAZO23_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO24_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcNumber, Amount, AsOnDate, AmountIn, UserID from VELTAZO24_Report Where UserId ='" & UserId & "'"
                Case UCase("VELTAZO25_Report")
                    strQuery = "Select Auto, Groups, Selection, SrNo, Perticular, Code, AcNumber, Amount, AsOnDate, AmountIn, UserID from VELTAZO25_Report Where UserId ='" & UserId & "'"
                ' The detail table links to its parent rows through MainAuto and uses OnDate
                ' rather than AsOnDate.
                Case UCase("VELTAZO25_ReportDet")
                    strQuery = "Select Auto, MainAuto, AcNumber, Amount, OnDate, UserID from VELTAZO25_ReportDet Where UserId ='" & UserId & "'"

            End Select
            If strQuery <> "" Then
                Dim dt As DataTable
                dt = OpenDataTable(strQuery, "", True)
                Return dt
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OpenReportTable", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' An empty UserId clears the whole table. Any other value deletes only that user's rows, with
    ''' quotes doubled as in OpenReportTable. True is returned once ExecuteQuery comes back; a
    ''' failure throws instead of returning False.
    ''' </summary>
    Public Function DeleteUserRecord(ByVal strTableName As String, ByVal UserId As String) As Boolean
        Try
            If UserId = "" Then
                ExecuteQuery("Delete From " & strTableName, True, 180)
            Else
                ExecuteQuery("Delete From " & strTableName & " Where UserId ='" & Replace(UserId, "'", "''") & "'", True, 180)
            End If
            DeleteUserRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteUserRecord", g_modName, True)
        End Try
    End Function

    Public Function GetCompanyList() As DataTable
        Try
            ' Returns every column and row of Company.
            Return OpenDataTable("Select * from Company", "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCompanyList", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs the given statement as is. The function result is never assigned, so it returns
    ''' Nothing.
    ''' </summary>
    Public Function CreateTableFromQuery(ByVal mStr As String) As Object
        Try
            ExecuteQuery(mStr, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateTableFromQuery", g_modName, True)
        End Try
    End Function

    Public Function UpdateData(ByVal dt As DataTable) As Boolean
        Try
            ' Passes the table's pending changes to the inherited UpdateDataTable and returns its
            ' result.
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateData", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Runs any SELECT text as given and returns the rows.
    ''' </summary>
    Public Function GetListByQuery(ByVal StrQuery As String, Optional ByVal mTableName As String = "") As DataTable
        Try
            Dim tmpDT As DataTable = Nothing
            tmpDT = OpenDataTable(StrQuery, "", True)
            Return tmpDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByQuery", "clsSociety", True)
        End Try
    End Function

    ''' <summary>
    ''' Builds the control form register. It lists limits on accounts of base type 4 or 5 in the
    ''' mFromAcNo to mToAcNo range, sanctioned by authority mSanctionBy, with effective dates from
    ''' mFromDate to mToDate; rows with status 9 on the account or the limit are left out. The rows
    ''' go into a terminal-specific table, are read back, and are bound to the ControlFormReg
    ''' layout. On success blnData becomes True and the report is returned.
    ''' </summary>
    Public Function GetControlFormRegister(ByRef blnData As Boolean, ByVal mFromDate As Date, _
ByVal mToDate As Date, ByVal mFromAcNo As Double, ByVal mToAcNo As Double, ByVal mSanctionBy As Integer, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal mAcType As String) As ReportDocument


        Dim Cls As New Solroza.Banking.CBS.CBSData.clsCallReport
        Dim DtTemp As New DataTable
        Dim mTempFld As String

        ' The table name carries the terminal id, so terminal 7 works in TmpCtrlForm7 and two
        ' terminals do not write into the same table.
        mTempFld = "TmpCtrlForm" & mTerminalId
        Dim mCols As Integer
        Dim mFYear As String
        Dim mPFYear As String
        Dim mGenRegSQL As String
        Dim mTmpSQL As String

        ' Derives the financial year (April to March) that contains mFromDate. A start date from
        ' April to December in year Y gives mPFYear Y and mFYear Y+1. A date from January to March
        ' in year Y gives mPFYear Y-1 and mFYear Y.
        If mFromDate.Month >= 4 And mFromDate.Month <= 12 Then
            mPFYear = mFromDate.Year
            mFYear = mFromDate.Year + 1
        Else
            mPFYear = mFromDate.Year - 1
            mFYear = mFromDate.Year
        End If
        Try
            ' Called before the create statement, because CREATE TABLE AS and SELECT INTO both
            ' need the table name to be free.
            DeleteDummyTable(mTempFld)
            If DBType = DataBaseTypeEnum.ORACLE Then
                ' Oracle form: CREATE TABLE AS SELECT. Cnt is the r2 count of qualifying limits
                ' from 1 April of mPFYear up to mFromDate. The year column maps each effective
                ' date to its financial year, with month 3 or earlier staying in the same year.
                ' amt sums a customer's live limits only when that customer has more than one,
                ' otherwise it is null. Documents1 takes the description that sorts last. Purpose
                ' and security use (+) outer joins, so accounts without them stay in.
                mTmpSQL = "Create Table " & mTempFld & "  AS  Select (r2.rec) as Cnt,M.AcNo,M.Acno As Acn, LM.LimitNumber,M.AcType,A.BaseType, A.AlphaCode,  A.AccountName,A1.DESCR, " & "Ltrim(Rtrim(C.ResAddress1 || ' ' || C.ResAddress2 || ' ' || C.ResAddress3 || ' ' || C.ResCity)) As Address , Ac.Purpose,P.Descr As PurposeName,S.Descr As SecurityType, M.Name, " & "(SELECT AVG(NVL(C.ANNUALINCOME,0)) FROM CUSTOMER C  WHERE M.CUSTomerNumber=C.CODE GROUP BY C.CODE) as AVG,  LM.EffectiveDate as SanctionDate , " _
                & " case when to_Number(to_Char(NVL(LM.EffectiveDate,to_Date('01-Jan-1900')),'MM')) <= 3   then to_Number(to_Char(NVL(LM.EffectiveDate,to_Date('01-Jan-1900')),'YYYY')) " & "else to_Number(to_Char(NVL(LM.EffectiveDate,to_Date('01-Jan-1900')),'YYYY')) +1 end  as year," & "lm.Amount as principle,  " & "Lm.Amount as DisbursedAmount,Lm.Amount as Limit , " _
                 & " lm.renewaldate as RepaymentSchedule , " _
                 & "(select sum(l.amount) from " _
                 & "limitaccount l, accounts m  Where l.Acno = m.Acno And c.code = m.customernumber And NVL(m.Status,0) <> 9 And NVL(l.Status,0) <> 9 " _
                 & "group by c.code having  count(*)>1) as amt, " _
                 & "(select  description from documentmaster d,documentreceivemaster dr where  d.Auto=dr.documentcode and dr.acno=m.acno and RowNum<=1) as Documents, " _
                 & "(Select * from (select description from documentmaster d,documentreceivemaster dr  where d.Auto=dr.documentcode and dr.acno=m.acno order by description desc) where RowNum<=1) as Documents1 " _
                 & "From AUTHORITY A1 ,Accounts M,Customer C,AccountType A,  Purpose P,LimitAccount Lm,SecurityNature S , AccountCodes ac," _
                 & " (select count(*) as rec From AUTHORITY A1 ,Accounts M,Customer C,AccountType A,  Purpose P,Limitaccount Lm,SecurityNature S  , Accountcodes ac Where m.Acno = ac.acno " _
                 & "and M.AcType = A.Code AND A1.CODE=Ac.AUTHORITY  and a1.code= " & mSanctionBy _
                 & " And M.CustomerNumber = C.Code  And m.Acno = Lm.Acno And m.Acno = Lm.Acno  And ac.Purpose = P.Code " _
                 & " And Lm.SecurityCode =  S.Code  And NVL(Lm.Status,0) <> 9  And NVL(M.Status,0) <> 9" _
                 & " And M.AcNo between " & mFromAcNo & " and " & mToAcNo & " And A.BaseType In (4,5)  " _
                 & " And lm.effectivedate >= '" & GetDateStringForSQL(mToDate, False) & "' and lm.effectivedate <= '31-Mar-" & mFYear _
                 & "') r1 , (select count(*) as rec From AUTHORITY A1 ,Accounts M,Customer C,AccountType A," _
                 & "Purpose P,LimitAccount Lm,SecurityNature S  , AccountCodes ac  Where m.acno = ac.acno and M.AcType = A.Code AND A1.CODE=Ac.AUTHORITY and a1.code= " & mSanctionBy & " And M.Customernumber = C.Code  And m.Acno = Lm.Acno And " _
                 & " m.Acno = Lm.Acno And Ac.Purpose = P.Code And Lm.SecurityCode = S.Code And NVL(Lm.Status,0) <> 9 And NVL(M.Status,0) <> 9" _
                 & " And M.AcNo Between " & mFromAcNo & " and " & mToAcNo & " And A.BaseType In (4,5)  and lm.effectivedate >= '01-Apr-" & mPFYear _
                 & "' And lm.effectivedate <= '" & GetDateStringForSQL(mFromDate, False) & "') r2" _
                 & " Where m.Acno = ac.acno and M.AcType = A.Code " _
                 & " And M.CustomerNumber = C.Code AND A1.CODE=Ac.AUTHORITY and a1.code= " & mSanctionBy & " And m.Acno = Lm.Acno And  Ac.Purpose = P.Code(+) " _
                 & " And m.Acno = LM.Acno  And LM.SecurityCode = S.Code (+)  And NVL(M.Status,0) <> 9 " _
                 & " And NVL(LM.Status,0) <> 9 And M.Acno Between " & mFromAcNo _
                 & " And " & mToAcNo & " And A.BaseType In (4,5)" _
                 & " and lm.effectivedate >= '" & GetDateStringForSQL(mFromDate, False) & "' and lm.effectivedate <= '" & GetDateStringForSQL(mToDate, False) & "' order by m.acno"

                mGenRegSQL = mTmpSQL


            Else
                ' SQL Server form of the same query, writing into the new table with SELECT INTO.
                ' It uses ISNULL in place of NVL, TOP 1 in place of RowNum, and *= for the purpose
                ' and security outer joins. Dates are formatted with SQLDATEFORMAT rather than
                ' GetDateStringForSQL.
                mTmpSQL = "SELECT * InTO " & mTempFld & " FROM ( Select (r2.rec) as Cnt,M.AcNo,M.Acno As Acn, LM.LimitNumber,M.AcType,A.BaseType," _
                & " A.AlphaCode,  A.AccountName,A1.DESCR, " _
                & "Ltrim(Rtrim(C.ResAddress1 + ' ' + C.ResAddress2 + ' ' + C.ResAddress3 + ' ' + C.ResCity)) As Address" _
                & " , Ac.Purpose,P.Descr As PurposeName,S.Descr As SecurityType, M.Name, " _
                & "AVG=(SELECT AVG(ISNULL(C.ANNUALINCOME,0)) FROM CUSTOMER C  WHERE M.CUSTomerNumber=C.CODE GROUP BY " _
                & "C.CODE), SanctionDate = LM.EffectiveDate, " & _
                "year= case when DATEPART(mm,ISNULL(LM.EffectiveDate,0)) <= 3   then DATEPART(Yyyy,ISNULL(LM.EffectiveDate,0)) else DATEPART(Yyyy,ISNULL(LM.EffectiveDate,0))+1 end ," _
                & "lm.Amount as principle,  " _
                & "DisbursedAmount= Lm.Amount,Lm.Amount as Limit," _
                & " RepaymentSchedule = lm.renewaldate , (select sum(l.amount) from " _
                & "limitaccount l, accounts m  Where l.Acno = m.Acno And c.code = m.customernumber And IsNull(m.Status,0) <> 9 And IsNull(l.Status,0) <> 9 " _
                & "group by c.code having  count(*)>1) as amt, " _
                & "Documents=(select top 1 description from documentmaster d,documentreceivemaster dr where  d.Auto=dr.documentcode and dr.acno=m.acno), " _
                & "Documents1=(select top 1 description from documentmaster d,documentreceivemaster dr  where d.Auto=dr.documentcode and dr.acno=m.acno order by description desc) " _
                & "From AUTHORITY A1 ,Accounts M,Customer C,AccountType A," _
                & "  Purpose P,LimitAccount Lm,SecurityNature S , AccountCodes ac," _
                & " (select count(*) as rec From AUTHORITY A1 ,Accounts M,Customer C,AccountType A," _
                & "  Purpose P,Limitaccount Lm,SecurityNature S  , Accountcodes ac Where m.Acno = ac.acno" _
                & " and M.AcType = A.Code AND A1.CODE=Ac.AUTHORITY  and a1.code= " & mSanctionBy & " And M.CustomerNumber = C.Code " _
                & " And m.Acno = Lm.Acno And m.Acno = Lm.Acno  And ac.Purpose = P.Code " _
                & " And Lm.SecurityCode =  S.Code  And IsNull(Lm.Status,0) <> 9 " _
                & " And IsNull(M.Status,0) <> 9 And M.AcNo between " & mFromAcNo & " and " _
                & mToAcNo & " And A.BaseType In (4,5)   And lm.effectivedate >= '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' and lm.effectivedate <= '31-Mar-" & mFYear _
                & "') r1 , (select count(*) as rec From AUTHORITY A1 ,Accounts M,Customer C,AccountType A," _
                & "Purpose P,LimitAccount Lm,SecurityNature S  , AccountCodes ac  " _
                & "Where m.acno = ac.acno and M.AcType = A.Code AND A1.CODE=Ac.AUTHORITY and a1.code= " & mSanctionBy & " And M.Customernumber = C.Code  And m.Acno = Lm.Acno And " _
                & " m.Acno = Lm.Acno And Ac.Purpose = P.Code" _
                & " And Lm.SecurityCode = S.Code And IsNull(Lm.Status,0) <> 9 And IsNull(M.Status,0) <> 9" _
                & " And M.AcNo Between " & mFromAcNo & " and " & mToAcNo & " And A.BaseType In (4,5)  and lm.effectivedate >= '01-Apr-" & mPFYear _
                & "' And lm.effectivedate <= '" & mFromDate.ToString(SQLDATEFORMAT(False)) & "') r2" _
                & " Where m.Acno = ac.acno and M.AcType = A.Code " _
                & " And M.CustomerNumber = C.Code AND A1.CODE=Ac.AUTHORITY and a1.code= " & mSanctionBy & " And m.Acno = Lm.Acno " _
                & "And  Ac.Purpose *= P.Code  And m.Acno = LM.Acno  And LM.SecurityCode *= S.Code " _
                & " And IsNull(M.Status,0) <> 9  And IsNull(LM.Status,0) <> 9 And M.Acno Between " & mFromAcNo _
                & " And " & mToAcNo & " And A.BaseType In (4,5) and lm.effectivedate >= '" & mFromDate.ToString(SQLDATEFORMAT(False)) _
                & "' and lm.effectivedate <= '" & mToDate.ToString(SQLDATEFORMAT(False)) & "' ) TMP order by acno"
                mGenRegSQL = mTmpSQL
            End If

            ' This statement both creates and fills the temporary table, so it must run before the
            ' read below.
            mCols = ExecuteQuery(mGenRegSQL, True, 180)
            ' The table is filled in account order but read back by sanction date, and that is the
            ' row order the report receives.
            mTmpSQL = "Select * FROM " & mTempFld & " order by sanctiondate"
            DtTemp = OpenDataTable(mTmpSQL, "", True)
            ' The rows are already in DtTemp, so the table is dropped at once. The Finally block
            ' also removes it on every exit path, including errors.
            DeleteDummyTable(mTempFld)
            If DtTemp.Rows.Count > 0 Then
                ' When the layout cannot be loaded, the function returns Nothing and leaves
                ' blnData as the caller passed it.
                If Cls.GetReport(CtrlRepPlus.ControlFormReg, RptFileTypeEnum.Report, True) = True Then
                    Try
                        ' Each named object must exist in the layout as a text object. Otherwise
                        ' the cast throws, the inner Catch rethrows, and the outer handler wraps
                        ' the error.
                        CType(Cls.m_Report.ReportDefinition.ReportObjects("txtBrName"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                        CType(Cls.m_Report.ReportDefinition.ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "Control Form Register for limits sanctioned from : " & mFromDate.ToString(SQLDATEFORMAT(False)) & " to " & mToDate.ToString(SQLDATEFORMAT(False))
                        CType(Cls.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User ID : " & mUserId & "/" & Trim(mTerminalId)
                        ' The register rows become the source of the layout's first database
                        ' table.
                        Cls.m_Report.Database.Tables(0).SetDataSource(DtTemp)
                    Catch ex As Exception
                        Throw
                    End Try
                    blnData = True
                    GetControlFormRegister = Cls.m_Report
                    Cls = Nothing
                Else
                    Exit Function
                End If
            Else
                ' No qualifying limits: the caller gets blnData False and a Nothing report.
                blnData = False
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetControlFormRegister", g_modName, True)
        Finally
            ' Finally runs on every Exit Function as well as on errors, so the terminal's table is
            ' never left behind by this method.
            If mTempFld.Trim.Length <> 0 Then
                DropTableExist(mTempFld, True)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Binds the user's rows in VELTAZO4_Report, ordered by Auto, to the VELTAZOSalaryReport layout
    ''' and sets the bank header, the "user / terminal" text and the rounding caption. Those rows
    ''' must already have been written for this user, since this method only reads them.
    ''' </summary>
    Public Function GetKGBSTMTStatement(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim Cls As New Solroza.Banking.CBS.CBSData.clsCallReport
        Dim dt As New DataTable
        Try
            Dim strSQL As String
            strSQL = "Select * FROM VELTAZO4_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dt = OpenDataTable(strSQL, "", True)
            ' With no rows the result is Nothing and blnData keeps the caller's value. blnData
            ' becomes True only after the layout loads and is filled.
            If dt.Rows.Count <= 0 Then
                GetKGBSTMTStatement = Nothing
            Else
                ' When GetReport returns False, nothing is assigned, so the function also returns
                ' Nothing.
                If Cls.GetReport(CtrlRepPlus.VELTAZOSalaryReport, RptFileTypeEnum.Report, True) = True Then
                    Cls.m_Report.Database.Tables(0).SetDataSource(dt)
                    CType(Cls.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(Cls.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(Cls.m_Report.ReportDefinition.ReportObjects("txtRounding"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRoundTitle
                    GetKGBSTMTStatement = Cls.m_Report
                    blnData = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKGBSTMTStatement", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as GetKGBSTMTStatement, but reads the user's VELTAZO5_Report rows into the
    ''' KGBSCSTFarmersReport layout.
    ''' </summary>
    Public Function GetKGBSCSTFarmersStatement(ByRef blnData As Boolean, ByVal mDate As Date, ByVal mUserId As String, ByVal mTerminalId As Integer, ByVal mBranchId As Integer, ByVal mWorkingDate As Date, ByVal strRoundTitle As String) As ReportDocument
        Dim Cls As New Solroza.Banking.CBS.CBSData.clsCallReport
        Dim dt As New DataTable
        Try
            Dim strSQL As String
            strSQL = "Select * FROM VELTAZO5_Report WHERE UserID = '" & Replace(mUserId, "'", "''") & "' ORDER BY Auto "
            dt = OpenDataTable(strSQL, "", True)
            ' An empty table for this user gives Nothing and leaves blnData unchanged, so callers
            ' must check the result as well as the flag.
            If dt.Rows.Count <= 0 Then
                GetKGBSCSTFarmersStatement = Nothing
            Else
                If Cls.GetReport(CtrlRepPlus.KGBSCSTFarmersReport, RptFileTypeEnum.Report, True) = True Then
                    ' The data source is bound before the text objects are set. Either order
                    ' works, because both act on the same loaded report object.
                    Cls.m_Report.Database.Tables(0).SetDataSource(dt)
                    CType(Cls.m_Report.ReportDefinition.ReportObjects("txtBank"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader
                    CType(Cls.m_Report.ReportDefinition.ReportObjects("txtUser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mUserId & " / " & mTerminalId
                    CType(Cls.m_Report.ReportDefinition.ReportObjects("txtRounding"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = strRoundTitle
                    GetKGBSCSTFarmersStatement = Cls.m_Report
                    blnData = True
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKGBSCSTFarmersStatement", g_modName, True)
        End Try
    End Function
End Class
