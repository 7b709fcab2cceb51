' Holds data-access routines for interest calculation and application, building each SQL statement
' as text in Oracle or SQL Server form depending on DBType. Errors are rethrown wrapped by
' LANVOVEXError with the method name. One routine archives the calculation history into its log
' table within a single transaction. Another builds a view over monthly transaction tables. Three
' work on IntApplyAcknowledgement: the insert does not set AcknowStatus, the listing reads rows
' whose status is null or 0, and the acknowledgement update sets it to 1.
Option Strict Off
Option Explicit On


Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.iCBSNotification

Partial Public Class dIntCalc
    Inherits DataCommon


    ''' <summary>
    ''' Copies every InterestCalcHistory row into InterestCalcHistoryLog and then empties the
    ''' source, both under one transaction. It returns True after the commit; on any exception it
    ''' rolls back and rethrows.
    ''' </summary>
    Public Function TransferInterestCalcHistoryToLOG(ByRef mErrorStr As String) As Boolean
        Dim tnx As System.Data.Common.DbTransaction
        Dim istnx As Boolean
        Dim cn As DbConnection

        Try

            cn = cnOpenSP()

            ' A connection that fails to open returns False with mErrorStr set rather than
            ' throwing; no transaction exists yet, and Finally still runs.
            If cn.State <> ConnectionState.Open Then
                mErrorStr = "Error while opening connection"
                Return False
            End If

            tnx = cn.BeginTransaction
            ' istnx is True only between BeginTransaction and Commit, so Catch rolls back only a
            ' live transaction.
            istnx = True

            Dim mSql As String
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' No target column list is given, so the log table's columns must match this
                ' select by position. The Oracle form prepends a sequence value as the first
                ' column, and the SQL Server form has no such leading value.
                mSql = "insert into InterestCalcHistoryLog select SEQ_INTCALCHISTLOG_AUTO.NEXTVAL,Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern,ProductDate,MonthID,DrawingPower,CrProduct,CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct,AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate,IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt,PerquisiteIntRate,PerquisiteInterest,MinDebitInt from InterestCalcHistory "

                ExecuteQuery(mSql, cn, tnx)

                ' Delete keeps the removal inside tnx, whereas an Oracle truncate would commit
                ' implicitly.
                mSql = "delete from InterestCalcHistory"
                ExecuteQuery(mSql, cn, tnx)

            Else '--- Ms SQL Query 

                mSql = "insert into InterestCalcHistoryLog select Acno,UserInputStDate,UserInputEndDate,IntFromDate,IntToDate,CrPattern,ProductDate,MonthID,DrawingPower,CrProduct,CrRate,CrInterestAmt,DrProduct,DrRate,DrInterestAmt,AgClgProduct,AgClgRate,AgClgInterestAmt,PnlProduct,PnlRate,PnlInterestAmt,IntCalcDate,IntApplyDate,ReportDesc,InterestIndCr,InterestIndDr,InterestIndPenal,DrProdDays,AgClgProdDays,PenalProdDays,DrBalance,TaxOnCrInt,PerquisiteIntRate,PerquisiteInterest,MinDebitInt from InterestCalcHistory"

                ExecuteQuery(mSql, cn, tnx)

                ' In SQL Server a truncate inside a transaction is rolled back with it if the
                ' insert or commit fails.
                mSql = "truncate table InterestCalcHistory"
                ExecuteQuery(mSql, cn, tnx)

            End If

            tnx.Commit()
            istnx = False
            Return True

        Catch ex As Exception
            TransferInterestCalcHistoryToLOG = False
            If istnx Then tnx.Rollback()
            Throw LANVOVEXError(ex, "TransferInterestCalcHistoryToLOG", gModuleName, True)
        Finally
            ' Runs on every path (early False return, commit or exception), so the connection
            ' opened by cnOpenSP is closed.
            If Not IsNothing(cn) AndAlso cn.State = ConnectionState.Open Then cn.Close()
            cn = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Drops mViewName, then recreates it as a union all over one table per calendar month from
    ''' mFromDate through mToDate, skipping months whose table does not exist. Example: Jan 15 to
    ''' Mar 10 visits January, February and March. If no table exists, the view stays dropped and
    ''' False is returned.
    ''' </summary>
    Public Function CreateUnionForTrn(ByVal mFromDate As Date, ByVal mToDate As Date, ByVal mFromAcNO As Double, ByVal mToAcNO As Double, ByVal mViewName As String) As Boolean

        Dim mIsTrnTableExists As Boolean
        Dim mString As String
        Dim mTablename As String
        Dim ObjTransaction As New dLoanDetails
        Dim mTable As New DataTable

        DropView(mViewName, True)
        mString = "create view  " & mViewName & " as "

        Do While mFromDate <= mToDate

            ' Builds the name from "Trn", the abbreviated month name from the current culture and
            ' the four-digit year, e.g. TrnJan2023 under an English culture.
            mTablename = "Trn" & MonthName(Month(mFromDate), True) & Year(mFromDate)
            If Not mTable Is Nothing Then
                mTable.Rows.Clear()
                mTable.Clear()
                mTable = Nothing
            End If
            If CheckTableExists(mTablename) Then
                ' The case-sensitive search for "Select" finds nothing in the lowercase "create
                ' view" prefix. The first table therefore gets a plain Select, and each later
                ' table is appended with union all, which keeps duplicate rows.
                If mString.IndexOf("Select") > 0 Then
                    mString = mString & " union all select * from  " & mTablename
                Else
                    mString = mString & " Select * from  " & mTablename
                End If
                mIsTrnTableExists = True

            End If
            ' The next month is entered on its 1st, so the loop test compares that day against
            ' mToDate.
            mFromDate = DateAdd(Microsoft.VisualBasic.DateInterval.Month, 1, New Date(mFromDate.Year, mFromDate.Month, 1))
        Loop

        ' The statement is run only when at least one table was found, since "create view x as"
        ' with no select would be invalid.
        If mIsTrnTableExists = True Then
            CreateUnionForTrn = True
            ExecuteQuery(mString, True, 180)
        Else
            CreateUnionForTrn = False
        End If

    End Function

    ''' <summary>
    ''' Inserts one acknowledgement row for an interest application run. The row holds the Byte
    ''' flags for which interest kinds were applied, the totals, the batch number and the entry
    ''' operator, date and node. EntryTime comes from the database clock; EntryDate comes from
    ''' pEntryDate.
    ''' </summary>
    Public Function IntertForIntApplAcknowledgement(ByVal pBranchCode As Integer, ByVal pAcType As Short, ByVal pCurrencyCode As String, ByVal pIntAppDate As Date, ByVal pCrInt As Byte, ByVal pDrInt As Byte, ByVal pAgClgInt As Byte, ByVal pPenalInt As Byte, ByVal pOnlyInt7 As Byte, ByVal pAccumInt As Byte, ByVal pNoOfAc As Integer, ByVal pNormalDrInt As Decimal, ByVal pNormalCrInt As Decimal, ByVal pNormalAgClInt As Decimal, ByVal pNormalPenalInt As Decimal, ByVal pTaxOnCrInt As Decimal, ByVal pIntInd7 As Decimal, ByVal pPenalIntInd7 As Decimal, ByVal pNPAIntInd7 As Decimal, ByVal pAccumDrIntProv As Decimal, ByVal pTaxOnDrInt As Decimal, ByVal pAccumCrIntProv As Decimal, ByVal pTDBatchNo As Integer, ByVal pOpr As Integer, ByVal pEntryDate As Date, ByVal pEntryNode As Integer, ByVal pIntAppFrom As Short, ByVal pSingleIntAppBranch As Integer, ByVal pSingleAcNo As Long) As Boolean
        Dim mEntryTime As String
        Dim mSql As String
        Try

            ' Doubling single quotes keeps the currency code inside its quoted literal. Every
            ' other value is numeric or a date formatted by GetDateStringForSQL.
            pCurrencyCode = Replace(pCurrencyCode, "'", "''")

            ' Oracle draws AutoNo from SEQ_IntApplyAcknowledgement.NextVal; the SQL Server
            ' statement supplies no AutoNo.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mEntryTime = "sysdate"
                mSql = "Insert into IntApplyAcknowledgement (AutoNo,BranchCode,AcType,CurrencyCode,ApplyDate,IsCrInt,IsDrInt,IsAgClgInt, " & _
                        " IsPenalInt, IsIntInd7,IsAccumtInt, NoOfAc,NormalDrInt,NormalCrInt,NormalAgClgInt,NormalPenalInt,TaxOnCrInt," & _
                        "IntInd7,PenalIntInd7,NPAIntInd7,AccumDrIntProv,TaxOnDrInt,AccumCrIntProv,TDBatchNo,EntryOpr,EntryDate,EntryNode,EntryTime,IntAppFrom,SingleIntAppBranch,AcNo) " & _
                        " values (SEQ_IntApplyAcknowledgement.NextVal," & pBranchCode & "," & pAcType & ",'" & pCurrencyCode & "','" & GetDateStringForSQL(pIntAppDate, False) & "'," & pCrInt & "," & pDrInt & "," & pAgClgInt & "," & _
                        pPenalInt & "," & pOnlyInt7 & "," & pAccumInt & ", " & pNoOfAc & "," & pNormalDrInt & "," & pNormalCrInt & "," & pNormalAgClInt & "," & pNormalPenalInt & "," & pTaxOnCrInt & "," & _
                        pIntInd7 & "," & pPenalIntInd7 & "," & pNPAIntInd7 & "," & pAccumDrIntProv & "," & pTaxOnDrInt & "," & pAccumCrIntProv & "," & pTDBatchNo & ", " & pOpr & ",'" & GetDateStringForSQL(pEntryDate, False) & "'," & _
                        pEntryNode & "," & mEntryTime & "," & pIntAppFrom & "," & pSingleIntAppBranch & "," & pSingleAcNo & ")"

            Else '--- Ms SQL Query 
                mEntryTime = "getdate()"
                mSql = "Insert into IntApplyAcknowledgement (BranchCode,AcType,CurrencyCode,ApplyDate,IsCrInt,IsDrInt,IsAgClgInt, " & _
                        " IsPenalInt, IsIntInd7,IsAccumtInt, NoOfAc,NormalDrInt,NormalCrInt,NormalAgClgInt,NormalPenalInt,TaxOnCrInt," & _
                        "IntInd7,PenalIntInd7,NPAIntInd7,AccumDrIntProv,TaxOnDrInt,AccumCrIntProv,TDBatchNo,EntryOpr,EntryDate,EntryNode,EntryTime,IntAppFrom,SingleIntAppBranch,AcNo) " & _
                        " values (" & pBranchCode & "," & pAcType & ",'" & pCurrencyCode & "','" & GetDateStringForSQL(pIntAppDate, False) & "'," & pCrInt & "," & pDrInt & "," & pAgClgInt & "," & _
                        pPenalInt & "," & pOnlyInt7 & "," & pAccumInt & ", " & pNoOfAc & "," & pNormalDrInt & "," & pNormalCrInt & "," & pNormalAgClInt & "," & pNormalPenalInt & "," & pTaxOnCrInt & "," & _
                        pIntInd7 & "," & pPenalIntInd7 & "," & pNPAIntInd7 & "," & pAccumDrIntProv & "," & pTaxOnDrInt & "," & pAccumCrIntProv & "," & pTDBatchNo & ", " & pOpr & ",'" & GetDateStringForSQL(pEntryDate, False) & "'," & _
                        pEntryNode & "," & mEntryTime & "," & pIntAppFrom & "," & pSingleIntAppBranch & "," & pSingleAcNo & ")"

            End If
            ExecuteQuery(mSql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IntertForIntApplAcknowledgement", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns unacknowledged rows joined to Accounttype on both code and currency. The left outer
    ''' join to Users keeps rows whose EntryOpr matches no user, leaving AlphaCode null. With
    ''' pCountOnly the result is a single count with no ordering.
    ''' </summary>
    Public Function GetListForAcknowledgeIntApp(ByVal pBranchCode As Integer, ByVal pworkingDate As Date, ByVal pCountOnly As Boolean) As DataTable
        Dim mSql As String
        Try

            If pCountOnly Then
                mSql = "select Count(i.AutoNo) "
            Else
                mSql = "select i.*,U.AlphaCode,at.Alphacode as AcTypeAlpha  "
            End If
            mSql += " from Accounttype at,IntApplyAcknowledgement i left outer join Users u on i.EntryOpr=u.code  where at.code=i.AcType and at.CurrencyCode=i.CurrencyCode and (i.AcknowStatus is null or i.AcknowStatus=0)"

            ' A null working date, as judged by IsDateNull, drops the date filter and lists
            ' pending rows from every entry date.
            If Not IsDateNull(pworkingDate) Then
                mSql = mSql + " and i.EntryDate='" & GetDateStringForSQL(pworkingDate, False) & "' "
            End If

            ' Branch code 9999 selects rows with IntAppFrom=2 from any branch. Any other code,
            ' e.g. 12, selects IntAppFrom=1 rows whose SingleIntAppBranch is 12.
            If pBranchCode = 9999 Then
                mSql = mSql + " and i.IntAppFrom=2 "
            Else
                mSql = mSql + " and i.IntAppFrom=1 and i.SingleIntAppBranch=" & pBranchCode & " "
            End If

            If Not pCountOnly Then
                mSql += " order by i.EntryDate,i.AutoNo"
            End If

            Return OpenDataTable(mSql, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAcknowledgeIntApp", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Sets AcknowStatus=1 with the acknowledging operator, date, node and database-clock time on
    ''' every row whose AutoNo appears in strAutoNos, whatever its current status.
    ''' </summary>
    Public Function AcknowledgementOfIntAppl(strAutoNos As String, pAcknOpr As Integer, pAcknDate As Date, pAcknNode As Integer) As Boolean
        Dim mSql As String
        Dim mCurDate As String

        Try

            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                mCurDate = "sysdate"
            Else '--- Ms SQL Query 
                mCurDate = "getdate()"
            End If

            ' Keeps only digits, commas and spaces, and Nothing becomes empty, e.g. "12, 15;x"
            ' becomes "12, 15". An empty result produces "in ()", which the database rejects, so
            ' the call throws.
            strAutoNos = System.Text.RegularExpressions.Regex.Replace(If(strAutoNos, ""), "[^0-9, ]", "")

            mSql = "Update IntApplyAcknowledgement set AcknowStatus=1,AcknwOpr=" & pAcknOpr & ", AcknwDate='" & GetDateStringForSQL(pAcknDate, False) & "', AcknwNode=" & pAcknNode & ",AcknwTime=" & mCurDate & " where autono in (" & strAutoNos & ")"

            ExecuteQuery(mSql, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AcknowledgementOfIntAppl", gModuleName, True)
        End Try
    End Function


End Class
