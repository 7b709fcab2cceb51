' Queries and updates cheque-truncation inward clearing items, which live in one table per month
' whose name GetCTSInwardClgTableName builds from a date. It also looks up bookings on
' clearingtransactions and accounts by cheque number. Pending items carry status 0, and the two
' list methods split them by how many cheque-book ranges of base type 2–5 accounts cover their
' serial number. PassInwardClearingRecord moves an item to status 1 with its account details and a
' DailyAuto number, the reject methods set status 2, and
' MarkRejectedInwardClearingRecordAsNormalEntry clears an item found by DailyAuto back to status
' 0. Each method picks its table from the date it is given, so that date decides which month's
' items are touched.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports System.Text
Imports System.Data.OracleClient
Partial Public Class dClearingTransactions
    Inherits DataCommon

#Region "CTS Inward Clearing"
    Public Function GetCTSInwardClearingUnAuthorisedListWithMultipleAC(ByVal workingDate As Object) As DataTable
        Dim sBuilder As String = ""
        ' The name starts with # so it is a session temporary table, and the time suffix keeps
        ' names from repeated calls apart.
        Dim chequeCountTable As String = "#tMultipleAcChq" & Now.ToString("ddMMyyyyhhmmss")
        Try

            ' For each pending serial number, counts the matching accounts. A match needs an
            ' authorised cheque book whose range covers the serial, an account of base type 2 to
            ' 5, a branch whose self-clearing code equals characters 7 to 9 of the payor routing
            ' number, and a transaction code defined for that account's base type.
            sBuilder = " Select distinct ct.serialno,count(ct.serialno) chqcount into " _
                         & chequeCountTable _
                         & " From Chequebook C " _
                         & " inner join Accounts A" _
                         & " on C.Acno=A.Acno And C.Authorised=1 And A.BaseType in (2,3,4,5) " _
                         & " inner join " & GetCTSInwardClgTableName(workingDate) _
                         & " ct on ct.status=0 and" _
                         & "  ct.serialno Between c.ChequeNumber And (c.ChequeNumber + c.Pages)-1 " _
                         & " inner join branchmaster bm" _
                         & " on a.branchcode = bm.code and bm.selfbranchclg =substring(ct.payorbankroutno,7,3) " _
                         & " inner join micrtransactioncode m on ct.transcode = m.trncode and m.basetype = a.basetype " _
                         & " group by ct.serialno having count(ct.serialno) >= 1 "
            ExecuteQuery(sBuilder, False, 180)

            ' The first half returns pending items whose serial matched more than one account. The
            ' union adds pending items that matched no account at all, so items with exactly one
            ' match are left out.
            sBuilder = " select a.Autotrno,a.ItemAuto,a.SerialNo,a.PresentmentDate,a.Amount,a.ClearingType," _
                            & "a.PayorBankRoutNo,a.PresentingBankRoutNo,a.TransCode " _
                            & " from " & GetCTSInwardClgTableName(workingDate) _
                            & " a inner join " & chequeCountTable & " b on a.serialno = b.serialno " _
                            & " and a.status=0 and isnull(b.chqcount,0) > 1 " _
                            & " union " _
                            & " select a.Autotrno,a.ItemAuto,a.SerialNo,a.PresentmentDate,a.Amount,a.ClearingType,a.PayorBankRoutNo,a.PresentingBankRoutNo,a.TransCode  from " & GetCTSInwardClgTableName(workingDate) & " a where a.status=0 " _
                            & " and a.serialno not in (select isnull(serialno,0) from " & chequeCountTable & ") "
            Return OpenDataTable(sBuilder, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSInwardClearingUnAuthorisedListWithMultipleAC", gModuleName, True)
        End Try
    End Function
    Public Function GetCTSInwardClearingUnAuthorisedListWithSingleAC(ByVal workingDate As Object) As DataTable
        Dim sBuilder As String = ""
        Dim chequeCountTable As String = "#tSingleAcChq" & Now.ToString("ddMMyyyyhhmmss")
        Try

            ' Keeps only serial numbers that match exactly one account under the same rules as the
            ' multiple-account list.
            sBuilder = " Select distinct ct.serialno into " _
                         & chequeCountTable _
                         & " From Chequebook C " _
                         & " inner join Accounts A" _
                         & " on C.Acno=A.Acno And C.Authorised=1 And A.BaseType in (2,3,4,5) " _
                         & " inner join " & GetCTSInwardClgTableName(workingDate) _
                         & " ct on ct.status=0 and" _
                         & "  ct.serialno Between c.ChequeNumber And (c.ChequeNumber + c.Pages)-1 " _
                         & " inner join branchmaster bm" _
                         & " on a.branchcode = bm.code and bm.selfbranchclg =substring(ct.payorbankroutno,7,3) " _
                         & " inner join micrtransactioncode m on ct.transcode = m.trncode and m.basetype = a.basetype " _
                         & " group by ct.serialno having count(ct.serialno) =1 "
            ExecuteQuery(sBuilder, False, 180)

            ' Joins back through the cheque book and account so each single-match item comes with
            ' the account number, cheque alpha, customer number, name and account type needed to
            ' pass it.
            sBuilder = " select a.Autotrno,a.ItemAuto,a.SerialNo,a.PresentmentDate,a.Amount,a.ClearingType," _
                            & "a.PayorBankRoutNo,a.PresentingBankRoutNo,a.TransCode  ,ac.acno,c.chequealpha,ac.customernumber,ac.name,ac.actype " _
                            & " from " & GetCTSInwardClgTableName(workingDate) _
                            & " a inner join " & chequeCountTable & " b on a.serialno = b.serialno " _
                            & " and a.status=0 " _
                            & " inner join Chequebook C on a.serialno Between c.ChequeNumber And (c.ChequeNumber + c.Pages)-1 " _
                            & "  inner join Accounts Ac on C.Acno=Ac.Acno And C.Authorised=1 And Ac.BaseType in (2,3,4,5) " _
                            & " inner join branchmaster bm" _
                            & " on ac.branchcode = bm.code and bm.selfbranchclg =substring(a.payorbankroutno,7,3) " _
                            & " inner join micrtransactioncode m on a.transcode = m.trncode and m.basetype = ac.basetype "
            Return OpenDataTable(sBuilder, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSInwardClearingUnAuthorisedListWithSingleAC", gModuleName, True)
        End Try
    End Function

    Public Function GetCTSInwardClearingUnAuthorisedCount(ByVal workingDate As Object) As Integer
        Dim sBuilder As String = ""
        Dim iRetVal As Object
        Try
            sBuilder = " select count(Autotrno)  from " & GetCTSInwardClgTableName(workingDate) & " where status=0 "
            iRetVal = ExecuteScalar(sBuilder, True)
            ' A null or DBNull result becomes an empty string, so Val gives 0 and the method
            ' returns 0 instead of failing.
            If Not IsNothing(iRetVal) AndAlso Val(iRetVal & "") > 0 Then
                Return iRetVal
            Else
                Return 0
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSInwardClearingUnAuthorisedCount", gModuleName, True)
        End Try
    End Function

    Public Function GetCTSInwardClearingRcord(ByVal AutoTrnNo As Long, ByVal workingDate As Object) As DataTable
        Dim sBuilder As String = ""
        Try
            ' Returns the item only while it is still pending; a passed or returned item gives an
            ' empty table.
            sBuilder = " select *  from " & GetCTSInwardClgTableName(workingDate) & " where status=0 and Autotrno=" & AutoTrnNo
            Return OpenDataTable(sBuilder, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSInwardClearingRcord", gModuleName, True)
        End Try
    End Function


    Public Function GetCTSInwardClearingRcordByDailyAuto(ByVal pDailyAuto As Long, ByVal workingDate As Object) As DataTable
        Dim sBuilder As String = ""
        Try
            ' DailyAuto is compared together with the authorisation date, so a passed item is
            ' found only by the number given on the working date it was passed.
            sBuilder = " select *  from " & GetCTSInwardClgTableName(workingDate) & " where status=1 and DailyAuto =" & pDailyAuto & " and Authodate ='" & GetDateStringForSQL(CDate(workingDate), False) & "'"
            Return OpenDataTable(sBuilder, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSInwardClearingRcord", gModuleName, True)
        End Try
    End Function

    Public Function PassInwardClearingRecord(ByVal autoTrnno As Long, ByVal authoby As Integer, _
                                              ByVal authodate As Object, ByVal custno As Long, ByVal acno As Long, _
                                            ByVal acname As String, ByVal actype As String, ByVal DlyAuto As Integer) As Boolean
        Dim sBuilder As String = ""
        Try
            ' The table is chosen from authodate, so an item is updated only in the table for the
            ' month of that date.
            sBuilder = " update " & GetCTSInwardClgTableName(authodate) & " set status=1,authorised=1,authoby=" & authoby _
                        & ",authodate='" & GetDateStringForSQL(CDate(authodate), False) & "' " _
                        & " ,custno=" & custno & ",acno=" & acno & ",acname='" & Replace(acname, "'", "''") & "',actype='" & Replace(actype, "'", "''") & "',dailyAuto = " & DlyAuto _
                        & " where Autotrno=" & autoTrnno
            ' Returns True when ExecuteQuery reports a nonzero result for the update.
            Return ExecuteQuery(sBuilder, True, 180) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassInwardClearingRecord", gModuleName, True)
        End Try
    End Function

    Public Function RejectInwardClearingRecord(ByVal autoTrnno As Long, ByVal rejectedBy As Integer, _
                                                ByVal ReturnDate As Object, ByVal ReturnReason As Integer) As Boolean
        Dim sBuilder As String = ""
        Try
            ' Marks the item returned with status 2 and records who returned it, the return date
            ' and the reason code. The month table follows ReturnDate.
            sBuilder = " update " & GetCTSInwardClgTableName(ReturnDate) & " set status=2,Returned=1,AuthoBy=" & rejectedBy _
                        & ",ReturnDate='" & GetDateStringForSQL(CDate(ReturnDate), False) & "' " _
                        & " ,ReturnReason=" & ReturnReason _
                        & " where Autotrno=" & autoTrnno
            Return ExecuteQuery(sBuilder, True, 180) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectInwardClearingRecord", gModuleName, True)
        End Try
    End Function

    Public Function MarkRejectedInwardClearingRecordAsNormalEntry(ByVal autoTrnno As Long, ByVal acno As Long, ByVal chequeNo As Integer _
                                            , ByVal amount As Decimal, ByVal workingDate As Date) As Boolean
        Dim sBuilder As String = ""
        Try
            ' Undoes both passing and return: status goes back to 0 and every authorisation,
            ' return and account field is nulled, so the item shows up again in the pending lists.
            sBuilder = " update " & GetCTSInwardClgTableName(workingDate) & " set status=0,Returned=null,ReturnDate=null,ReturnReason=null," _
                    & "authorised=null,AuthoBy=null,authodate=null " _
                    & " ,ReturnReasondesc=null,custno=null,acno=null,acname=null,actype=null,dailyauto=null " _
                    & " where DailyAuto=" & autoTrnno & " and acno=" & acno & " and serialno=" & chequeNo
            Return ExecuteQuery(sBuilder, True, 180) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkRejectedInwardClearingRecordAsNormalEntry", gModuleName, True)
        End Try
    End Function

    Public Function RejectInwardClearingRecordByDailyAuto(ByVal autoTrnno As Long, ByVal rejectedBy As Integer, _
                                                ByVal ReturnDate As Object, ByVal ReturnReason As Integer, ByVal workingDate As Object) As Boolean
        Dim sBuilder As String = ""
        Try
            ' The table comes from ReturnDate, while the row is picked by DailyAuto and by
            ' authorisation on workingDate. When those two dates fall in different months, the
            ' update looks in ReturnDate's month table.
            sBuilder = " update " & GetCTSInwardClgTableName(ReturnDate) & " set status=2,Returned=1,AuthoBy=" & rejectedBy _
                        & ",ReturnDate='" & GetDateStringForSQL(CDate(ReturnDate), False) & "' " _
                        & " ,ReturnReason=" & ReturnReason _
                        & " where DailyAuto =" & autoTrnno & " and Authodate ='" & GetDateStringForSQL(CDate(workingDate), False) & "'"
            Return ExecuteQuery(sBuilder, True, 180) <> 0
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectInwardClearingRecordByDailyAuto", gModuleName, True)
        End Try
    End Function
    Public Function GetCTSInwardClgTableName(ByVal workingDate As Object) As String
        Try
            ' The suffix is the month and two-digit year; a date with MM = 03 and yy = 24 gives
            ' ctsiwdetail0324. A value that CDate cannot convert raises an error here.
            Return ("ctsiwdetail" & CDate(workingDate).ToString("MMyy"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCTSInwardClgTableName", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lets callers confirm the month table exists before running the queries above, which would
    ''' otherwise fail on a missing table.
    ''' </summary>
    Public Function IsCTSInwardClgTableExists(ByVal workingDate As Object) As Boolean
        Try
            If CheckTableExists(GetCTSInwardClgTableName(workingDate)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCTSInwardClgTableExists", gModuleName, True)
        End Try
    End Function

#End Region

    Public Function IsDuplicateBookingEntry(ByVal iBranchId As Integer, _
                                            ByVal pChequeNo As Integer, _
                                            ByVal pAcNo As Long, _
                                            ByVal vrClgDate As Object, _
                                            ByVal lgClgBank As Integer, _
                                            ByVal lgClgBranch As Integer) As Boolean

        Dim dTemp As Object
        Dim strSQL As String

        Try

            ' Counts bookings with the same branch, cheque, account, clearing date, bank and
            ' clearing branch that are not returned. Rows with status 1 are not counted, and a
            ' null status is treated as 0 and counted.
            strSQL = "select Count(*) from clearingtransactions ct where " _
                & "ct.branchcode=" & iBranchId _
                & " and ct.chequenumber=" & pChequeNo _
                & " and ct.acno=" & pAcNo _
                & " and ct.trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "' " _
                & " and ct.bankcode=" & lgClgBank & " and " _
                & GetIsNullForSQL() & "(ct.status,0)<>1 and ct.returnindicator=0 " _
                & " and ct.clgbranch=" & lgClgBranch

            dTemp = ExecuteScalar(strSQL, True)

            If Val(dTemp & "") > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicateBookingEntry", gModuleName, True)
        End Try

    End Function


    Public Function GetListOfAcnoByChqno(ByVal lngChequeNo As Integer, _
                                            ByVal pBaseType As String, ByVal pBranchId As Integer, Optional ByVal pShortAcno As Integer = 0, Optional ByVal transCode As Int16 = 0, _
                                            Optional ByVal selfBranchClg As Int16 = 0, Optional ByVal searchText As String = "", Optional ByVal cityCode As Int16 = 0) As DataTable

        Dim strSQL As New System.Text.StringBuilder
        Try
            ' There is no WHERE clause. The cheque-range test and the later filters are appended
            ' onto the ON conditions of the joins, so the order in which parts are appended
            ' decides where each condition lands.
            strSQL.Append("Select Distinct A.Acno,A.Name,A.Status,C.ChequeAlpha" _
                           & " From Chequebook C" _
                           & " inner join Accounts A" _
                           & " on C.Acno=A.Acno And C.Authorised=1 And A.BaseType in (" & ToIntegerList(pBaseType) & ")" _
                           & " And " & lngChequeNo & " Between ChequeNumber And (ChequeNumber + Pages)-1 ")

            If pBranchId > 0 Then
                ' With Option Strict Off, pBaseType is compared numerically. For base type 1 the
                ' branch test uses 9999 in place of pBranchId, while child branches are still
                ' looked up under pBranchId.
                strSQL.Append(" And (A.BranchCode=" & (IIf(pBaseType = 1, 9999, pBranchId)) & " OR A.BranchCode IN(SELECT " & GetIsNullForSQL() & "(Code,0) FROM BranchMaster WHERE ParentBranch=" & pBranchId & "))")
            End If

            If pShortAcno <> 0 Then
                If DBType = EnumClass.DataBaseTypeEnum.oracle Then
                    ' Both branches compare the last six characters of the account number, so
                    ' pShortAcno 45678 matches an account ending in 045678.
                    strSQL.Append(" and SUBSTR(a.acno,length(a.acno)-6+1,6) = " & pShortAcno)
                Else
                    strSQL.Append(" and right(A.Acno,6) = " & pShortAcno)
                End If
            End If

            If transCode > 0 Then
                strSQL.Append("  inner join micrtransactioncode m on m.trncode=" & transCode & " and m.basetype = a.basetype ")
            End If

            ' The search text matches anywhere in the account number or name. It is appended after
            ' the optional transaction-code join, so it joins that join's ON conditions when that
            ' join is present.
            If searchText.Trim.Length > 0 Then
                strSQL.Append(" and (A.Acno like '%" & searchText.Replace("'", "''") & "%' or a.name like '%" & searchText.Replace("'", "''") & "%')")
            End If

            If selfBranchClg > 0 Then
                strSQL.Append(" inner join branchmaster bm on a.branchcode = bm.code and bm.selfbranchclg =" & selfBranchClg)
            End If

            ' When a city is given, that city's clearing suspense GL account is added to the list
            ' with a blank cheque alpha.
            If cityCode > 0 Then
                strSQL.Append(" union ")
                strSQL.Append(" select acno,name,status,'' chequealpha from accounts where acno=(select isnull(clearingsuspenseglac,0) from cities where code=" & cityCode & ") ")
            End If

            strSQL.Append(" Order By A.Acno ")

            Return OpenDataTable(strSQL.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAcnoByChqno", gModuleName, True)
        Finally
            strSQL = Nothing
        End Try

    End Function

End Class
