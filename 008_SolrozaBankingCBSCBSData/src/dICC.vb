' Reads and writes ICC cheque records and their slip batches for a branch by building SQL text and
' handing it to the DataCommon helpers OpenDataTable, ExecuteQuery, ExecuteScalar and
' UpdateDataTable. Lookups filter rows by type, number, year and branch, and use the iccindicator
' column to exclude or select rows. The list methods take their status-flag filter from an
' operation or authorisation enum. UpdateICCMarkasRemit updates the ICC row first, then reads it
' back and writes a matching iccreceive row, using a batch number from dICCRemittance. Batch
' methods give ids to new ICCSlipEntry rows and later change that batch's amount, cheque count and
' status by BatchId.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Text
Imports Solroza.Banking.CBS.Enums

Public Class dICC
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dICC"
    Protected Const TableName As String = "ICC"
    Private Const VcFieldDelimiter As String = "^"
    Private Const VcRecordDelimiter As String = "|"
    Private Const vcfICCNumberLen As Byte = 6
    Private Const vcIccTable As String = "ICC"
    Private Const vcBillsCtrlTable As String = "billscontrol"
    Private Const vcBillsCtrlBranchTable As String = "billscontrolbranch"

    ''' <summary>
    ''' The value the flag columns are compared against in fGetList; equality selects set flags, and
    ''' &lt;&gt; selects any other value.
    ''' </summary>
    Private Const vcYesFlag As Byte = 1

    ''' <summary>
    ''' Returns the single ICC row keyed by type, number, year and branch. A non-Nothing sQuery
    ''' replaces the generated SQL entirely, so the key arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pBillsType As Short, _
                                 ByVal ICCNumber As Integer, ByVal pYear As Integer, _
                                 Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Rows with a NULL iccindicator are excluded, as well as rows with indicator 9,
                ' because of the explicit "is not null" test.
                sSql = dbHelper.GetSelectQuery(vcIccTable) & " where ICCtype = " & pBillsType & " And ICCNumber = " & ICCNumber & "" & _
                       " And ICCYear = " & pYear & " And BranchCode = " & pBranchCode & " and (iccindicator is not null and iccindicator <> 9) "

            Else
                sSql = CStr(sQuery)
            End If
            GetRecord = OpenDataTable(sSql, vcIccTable, True)

        Catch ex As Exception
            ' Any failure is rethrown through LANVOVEXError with the method label and gModuleName;
            ' callers never get a partial result.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Saves added and changed rows of a table the caller got from this class. Whatever
    ''' UpdateDataTable reports is returned as is.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists the type, number and year of ICC rows for a branch, narrowed by the status flags that
    ''' suit the requested operation. pICCType 0 means all types.
    ''' </summary>
    Public Function fGetList(ByVal pListType As EnumClass.EnICCOperationType, ByVal pBranchCode As Integer, Optional ByVal pICCType As Integer = 0) As DataTable
        Try
            Dim sSql As String
            sSql = " Select ICCType,ICCNumber,ICCYear from ICC where branchcode = " & pBranchCode
            If IsNothing(pICCType) Or pICCType = 0 Then
            Else
                sSql = sSql & " and ICCTYPE = " & pICCType
            End If

            ' An operation type with no Case here adds no flag filter, so every row of the branch
            ' (and type) is returned. Receive and ICCRealization append identical conditions.
            Select Case pListType
                Case EnumClass.EnICCOperationType.AuhorisePayment

                    sSql = sSql & " and isBookingAuthorised = " & vcYesFlag & " and ischqcanceled <>  " _
                           & vcYesFlag & " and isChqReceived <> " & vcYesFlag

                Case EnumClass.EnICCOperationType.AuthoriseReceive

                    sSql = sSql & " and ischqReceivedAuthorised = " & vcYesFlag & " and ischqcanceled <>  " _
                           & vcYesFlag & " and ischqrealised <> " & vcYesFlag

                Case EnumClass.EnICCOperationType.AuthoriseRemit

                    sSql = sSql & " and ischqRealisedAuthorised =  " & vcYesFlag & " and ischqcanceled <>  " _
                           & vcYesFlag & " and ischqRemitted <> " & vcYesFlag

                Case EnumClass.EnICCOperationType.Pay

                    sSql = sSql & " and isBookingAuthorised <> " & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag

                Case EnumClass.EnICCOperationType.Receive

                    sSql = sSql & " and ischqrealised = " & vcYesFlag & " and ischqrealisedauthorised <>  " _
                    & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag

                Case EnumClass.EnICCOperationType.ICCRealization

                    sSql = sSql & " and ischqrealised = " & vcYesFlag & " and ischqrealisedauthorised <>  " _
                    & vcYesFlag & " and ischqcanceled <>  " & vcYesFlag

                Case EnumClass.EnICCOperationType.Remit

                    ' A NULL or 0 RemtSupervisor both count as not yet supervised, so rows marked
                    ' remitted but unsupervised are listed.
                    sSql = sSql & " and ischqremitted = " & vcYesFlag & " and (RemtSupervisor is null or " _
                           & "RemtSupervisor = 0) and ischqcanceled <>  " & vcYesFlag

            End Select

            fGetList = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts the ICC rows of a branch that still wait for the given kind of authorisation. Only
    ''' the two enum values tested below build a query.
    ''' </summary>
    Public Function GetUnAuthoList(ByVal pListFor As EnumClass.AuthoIDEnum, ByVal pBranchId As Integer) As Integer
        Try
            Dim sSql As String = ""
            If pListFor = EnumClass.AuthoIDEnum.ICCEntryAuthorise Then
                ' GetIsNullForSQL supplies the database's null-replacement function name, so
                ' "(col,0)" turns NULL flags into 0. A NULL booking flag therefore counts as
                ' unauthorised.
                sSql = "select count(*) from icc i where " & GetIsNullForSQL() & "(i.isbookingauthorised,0)=0 and " & GetIsNullForSQL() & "(i.iccindicator,0) <>9 and i.branchcode = " & pBranchId


            ElseIf pListFor = EnumClass.AuthoIDEnum.ICCChequeCancellationAuthorise Then
                ' Counts rows marked cancelled whose cancellation is not yet authorised. Unlike
                ' the entry count, iccindicator is not checked here.
                sSql = "select count(*) from icc  i where " & GetIsNullForSQL() & "(i.ischqcanceled,0) = 1 and " & GetIsNullForSQL() & "(i.isChqCanceledAuthorised,0)=0 and i.branchcode = " & pBranchId

            End If
            Dim rs As DataTable = OpenDataTable(sSql, TableName, True)
            If rs.Rows.Count <= 0 Then
                Return 0
            Else
                ' A NULL scalar becomes 0. Otherwise the first column of the first row is
                ' returned, which is the count(*).
                Return IIf(IsDBNull(rs.Rows(0).Item(0)), 0, rs.Rows(0).Item(0))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every ICC row linked to the given OCC number, year and type. The branch is matched
    ''' against recbranch, not BranchCode, so the result covers ICC rows received at that branch.
    ''' </summary>
    Public Function fIsOCCInICC(ByVal pBranchCode As Integer, ByVal pOCCNo As Integer, _
                                ByVal pOCCYear As Integer, ByVal pOCCType As Byte) As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(vcIccTable) & " where OCCNumber = " & pOCCNo & " and recbranch = " & pBranchCode & _
                    " and OCCYear = " & pOCCYear & " and OCCType = " & pOCCType

            fIsOCCInICC = OpenDataTable(sSql, vcIccTable, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fIsOCCInICC", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns all rows of one type and year for a branch whose iccindicator is 1 or 5. A NULL
    ''' indicator becomes 0 and so is excluded.
    ''' </summary>
    Public Function GetRecordForMultipeEntry(ByVal pBranchCode As Integer, ByVal pBillsType As Short, _
                             ByVal pYear As Integer, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' With no number in the filter, many rows can come back, unlike GetRecord.
                sSql = dbHelper.GetSelectQuery(vcIccTable) & " where ICCtype = " & pBillsType & _
                      " And ICCYear = " & pYear & " And BranchCode = " & pBranchCode & _
                       " and " & GetIsNullForSQL() & "(iccindicator,0) in (1,5) "

            Else
                sSql = CStr(sQuery)
            End If
            GetRecordForMultipeEntry = OpenDataTable(sSql, vcIccTable, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordForMultipeEntry", gModuleName, True)
        End Try
    End Function

    '*************************************************************************************************
    'Purpose: This module mark the ICCRemittance as Remittance on Entry
    'Input  : Branch code, ICC No, Year, Type Cheque Number, ICC type, Relization Date
    'Output : True on success , and error in case of failure
    '*************************************************************************************************
    Public Function UpdateICCMarkasRemit(ByVal pBranchCode As Integer, ByVal pICCNo As Integer, ByVal pICCYear As Integer _
                                         , ByVal pICCType As Byte, ByVal pRelDate As Object) As Boolean

        Dim obj As dICC
        Dim ObjBill As dBillsControl
        Dim objICCRemit As dICCRemittance
        Try
            Dim sSql As String
            ' Sets iccindicator to 6 and the remitted flag first. The iccreceive insert below
            ' depends on reading this row back.
            sSql = "update icc set iccindicator = 6,ischqremitted = 1,realisedate ='" & CDate(pRelDate).ToString(SQLDATEFORMAT(False)) & "' where BranchCode = " & pBranchCode & " and ICCYear = " & pICCYear & _
                   "  And icctype = " & pICCType & "  and  iccnumber = " & pICCNo

            ExecuteQuery(sSql, True, 180)
            ''''Update remittance till
            Dim rsICC As DataTable
            Dim rs As DataTable
            Dim SqlReceive As String
            obj = New dICC
            ' The re-read goes through GetRecord, which skips indicator 9 and NULL rows. Because
            ' the row now has indicator 6, it is found whenever the key matched a row. When no row
            ' matched, nothing is inserted, yet the method still returns True.
            rs = obj.GetRecord(pBranchCode, pICCType, pICCNo, pICCYear, Nothing)
            If rs.Rows.Count > 0 Then
                ObjBill = New dBillsControl
                ' The bills-control row for this ICC type supplies BaseType and CallingCode. If no
                ' row exists, they stay 0 and an empty string.
                rsICC = ObjBill.GetRecord(pICCType, "")
                Dim BillBaseType As Short = 0
                Dim mCallingcode As String = ""
                If rsICC.Rows.Count > 0 Then
                    ' Appending "" turns a DBNull into an empty string, and Val of "" is 0. The
                    ' same pattern protects every numeric column read below.
                    BillBaseType = VB.Val(rsICC.Rows(0)("BaseType") & "")
                    mCallingcode = rsICC.Rows(0)("CallingCode").ToString.Trim
                End If
                objICCRemit = New dICCRemittance
                ' A fresh batch number for the branch is taken from dICCRemittance before the
                ' insert, so each call to this method writes its receive row under a new batch.
                Dim NewBatchNo As Integer = objICCRemit.SetNextBatchNumber((pBranchCode))
                ' The receive row records the cheque as received, authorised and remitted at once.
                ' The relisation date fills receivedate, advicedate and realisedate. Creditamount
                ' fills both amount and receiveamount, and sendbank fills both favouring and
                ' BankName.
                SqlReceive = "insert into iccreceive (batchno,receiveby,receivedate,ctype,branchcode,billtype,billyear,iccno,amount,favouring,BankName,sendbranchcode,sendbranchname,advicedate,glaccount,receiveamount,operator,supervisor,realisedate,receiveauthorised,basetype,remittanceentrynode,remittanceauthorisenode)"
                ' Text values have single quotes doubled so they stay valid inside SQL string
                ' literals. For example, a bank name containing one apostrophe is written with
                ' two.
                SqlReceive = SqlReceive & " values(" & NewBatchNo & ",1,'" & CDate(pRelDate).ToString(SQLDATEFORMAT(False)) & "','" & mCallingcode.Replace("'", "''") & "'," & pBranchCode & "," & pICCType & "," & _
                            pICCYear & "," & pICCNo & "," & VB.Val(rs.Rows(0)("Creditamount") & "") & ",'" & _
                            rs.Rows(0)("sendbank").ToString.Trim().Replace("'", "''") & "','" & _
                            rs.Rows(0)("sendbank").ToString.Trim.Replace("'", "''") & "'," & VB.Val(rs.Rows(0)("RecBank") & "") & ",'" & _
                            rs.Rows(0)("sendbranch").ToString.Trim.Replace("'", "''") & "','" & CDate(pRelDate).ToString(SQLDATEFORMAT(False)) & "'," & _
                            VB.Val(rs.Rows(0)("accountnumber") & "") & "," & VB.Val(rs.Rows(0)("Creditamount") & "") & ",1,1,'" & _
                            CDate(pRelDate).ToString(SQLDATEFORMAT(False)) & "',1," & BillBaseType & ",1,1) "

                ExecuteQuery(SqlReceive, True, 180)
            End If

            UpdateICCMarkasRemit = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateICCMarkasRemit", gModuleName, True)
        Finally
            ' The helper objects are released in Finally, so this also happens when an exception
            ' is rethrown.
            obj = Nothing
            ObjBill = Nothing
            objICCRemit = Nothing
        End Try

        '''End of Update remittance till

    End Function
    ''' <summary>
    ''' Returns the ICC rows entered under one slip batch. Unlike GetRecord, rows with a NULL
    ''' iccindicator are included; only indicator 9 is excluded.
    ''' </summary>
    Public Function GetICCListByBatchId(ByVal pBatchId As Integer) As DataTable
        Try
            Dim sSql As String
            sSql = dbHelper.GetSelectQuery(TableName) & " where BatchId = " & pBatchId & " and (iccindicator is null or iccindicator<>9) "
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetICCListByBatchId", gModuleName, True)
        End Try

    End Function
    Public Function GetICCPendingBatchList(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim sSql As String
            ' For each open slip batch (Status 0) of the branch, the subqueries count and sum the
            ' ICC rows entered against it. Indicator-9 rows are left out of both. For a batch with
            ' no rows yet, EnteredChq is 0 and EnteredAmt is NULL, because SQL SUM over no rows
            ' gives NULL.
            sSql = "Select BatchId,BranchCode,SlipAmount,TotalCheques,BankCode,ICCType,OwnBranch,SendingBank,Status, " & _
             " (Select Count(*) From ICC Where BatchId=ise.BatchId and (iccindicator is null or iccindicator<>9)) EnteredChq, " & _
             " (Select Sum(CreditAmount) From ICC Where  BatchId=ise.BatchId and (iccindicator is null or iccindicator<>9)) EnteredAmt " & _
             " From ICCSlipEntry ise where BranchCode = " & pBranchCode & " and Status=0 "
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetICCPendingBatchList", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Returns the slip header for one batch unless its status is 9.
    ''' </summary>
    Public Function GetRecordICCSlipEntry(ByVal pBatchId As Integer) As DataTable
        Try
            Dim sSql As String
            sSql = "Select BatchId,BranchCode,SlipAmount,TotalCheques,BankCode,ICCType,OwnBranch,SendingBank,Status " & _
            " From ICCSlipEntry where BatchId = " & pBatchId & " and status <> 9"
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetICCPendingBatchList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Gives BatchIds to newly added slip rows, then saves the table. Rows that are not in the
    ''' Added state keep their existing BatchId.
    ''' </summary>
    Public Function InsertUpdateICCBatchEntry(ByVal dt As DataTable) As Boolean
        Try
            Dim BatchId As Integer = 0
            Dim BatchId1 As Integer = 0
            Dim BatchId2 As Integer = 0
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If BatchId = 0 Then
                        BatchId1 = GetNextAutoNo("ICC", "BatchId")
                        BatchId2 = GetNextAutoNo("ICCSlipEntry", "BatchId")
                        ' The first new id is the larger of the next auto numbers of ICC and
                        ' ICCSlipEntry, so it does not collide with ids already used in either
                        ' table. For example, next ICC 41 and next slip 38 give 41, and a second
                        ' added row gets 42.
                        BatchId = IIf(BatchId1 > BatchId2, BatchId1, BatchId2)
                    Else
                        BatchId = BatchId + 1
                    End If
                    dr("BatchId") = BatchId
                End If
            Next
            ' The table name is set to ICCSlipEntry before it is handed to UpdateDataTable,
            ' whatever name the caller gave it.
            dt.TableName = "ICCSlipEntry"
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateICCBatchEntry", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the slip amount of a batch. The value is written as given, not added to the
    ''' stored amount.
    ''' </summary>
    Public Function UpdateICCBatchAmount(ByVal pBatchId As Long, ByVal pAmount As Decimal) As Boolean
        Try
            ExecuteQuery("UPDATE ICCSlipEntry SET SlipAmount=" & pAmount & " WHERE BatchId=" & pBatchId, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateICCBatchAmount", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Overwrites the stored cheque count of a batch. The decimal value is concatenated straight
    ''' into the SQL.
    ''' </summary>
    Public Function UpdateICCBatchTotalCheque(ByVal pBatchId As Long, ByVal ptotCheque As Decimal) As Boolean
        Try
            ExecuteQuery("UPDATE ICCSlipEntry SET TotalCheques=" & ptotCheque & " WHERE BatchId=" & pBatchId, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateICCBatchTotalCheque", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Sets the batch status. GetICCPendingBatchList lists only status 0, and GetRecordICCSlipEntry
    ''' hides status 9.
    ''' </summary>
    Public Function UpdateICCBatchStatus(ByVal pBatchId As Long, ByVal pStatus As Decimal) As Boolean
        Try
            ExecuteQuery("UPDATE ICCSlipEntry SET Status=" & pStatus & " WHERE BatchId=" & pBatchId, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateICCBatchStatus", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Marks matching pending clearing transactions as status 1. Rows are matched by account, date,
    ''' exact trimmed particulars, type 2, voucher source and type 111, and authorised 1. Only rows
    ''' with no lot number (NULL or 0) are touched.
    ''' </summary>
    Public Function UpdateClearingTrnForCancellation(ByVal pAcno As Double, ByVal pTrnDate As Date, ByVal mParticulars As String) As Boolean
        Try
            ExecuteQuery("update clearingtransactions  set status = 1 " & _
                                     " where status = 0 and acno = " & pAcno & " and type = 2" & _
                                     " and trndate = '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and particulars = '" & _
                                     mParticulars.Trim.Replace("'", "''") & "' and vouchertakenfrom = 111 and vouchertype = 111" & _
                                     " and authorised = 1" & " and " & GetIsNullForSQL() & "(lotno,0)= 0 ", True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateClearingTrnForCancellation", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same filter as UpdateClearingTrnForCancellation except for the lot condition. It
    ''' reports whether the first matching row already carries a lot number. When this returns True
    ''' for that row, the cancellation update skips it.
    ''' </summary>
    Public Function IsLotGenerateForICC(ByVal pAcno As Double, ByVal pTrnDate As Date, ByVal mParticulars As String) As Boolean
        'this function will check whether the lot is generated or not
        Try
            Dim dt As DataTable
            dt = OpenDataTable("select " & GetIsNullForSQL() & "(lotno,0) as LotNo from clearingtransactions " & _
                                               " where status = 0 and acno = " & pAcno & " and type = 2" & _
                                               " and trndate = '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "' and particulars = '" & _
                                               mParticulars.Trim.Replace("'", "''") & "' and vouchertakenfrom = 111 and vouchertype = 111 and authorised = 1 ", "", True)
            If dt.Rows.Count > 0 Then
                ' Only the first returned row is examined. A NULL lot has already been turned into
                ' 0 by the query.
                If dt.Rows(0)("LotNo") <> 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsLotGenerateForICC", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists booking-authorised ICC rows of a branch that still await realisation authorisation.
    ''' Only rows with iccindicator 1 or 7 and no slip batch (BatchId 0 or NULL) are included. The
    ''' set of rows depends on the bank nature.
    ''' </summary>
    Public Function GetICCRealizationRecords(ByVal branchCode As Integer) As DataTable
        Dim strBuilder As New StringBuilder
        Dim mIsnullForSQL As String = GetIsNullForSQL()
        Try
            ' For a Society bank, each ICC row must match a clearingbranches row on drawee branch
            ' and bank code; rows without a match are dropped. Apart from own-branch drawees, rows
            ' qualify when the branch lacks local clearing or the drawee branch has
            ' ClearingApplicable 0.
            If getBankNature() = Enums.EnumClass.BankNatureEnum.Society Then
                strBuilder.Append(" Select c.callingcode,i.icctype, i.iccnumber,i.iccdate,i.iccyear, u.alphacode as operator ,i.creditamount,i.draweebranchname    ")
                strBuilder.Append(" from clearingbranches CB, icc i  ")
                strBuilder.Append(" left outer join billscontrol c on i.icctype=c.code left outer join users u on i.operator  = u.code   ")
                strBuilder.Append(" INNER JOIN  BRANCHMASTER BR ON I.BRANCHCODE = BR.CODE  where " & mIsnullForSQL & "(i.isbookingauthorised,0)=1 and " & mIsnullForSQL & "(i.realisationauthorised ,0)=0  ")
                strBuilder.Append(" and i.iccindicator in (1,7) " & _
                    " and cb.code = i.draweebranchcode and cb.BankCode = i.draweebankcode" & _
                   " and i.branchcode =  " & branchCode & " and (i.BatchId=0 or i.BatchId is null)  ")
                strBuilder.Append(" and (" & mIsnullForSQL & "(i.draweeonownbranch,0) <> 0 OR " & _
                                  "((" & mIsnullForSQL & "(BR.NotAvailLocalClearing,0)=1 or cb.ClearingApplicable = 0)    ")
                strBuilder.Append(" AND " & mIsnullForSQL & "(i.draweeonownbranch,0)=0 ))  order by i.icctype,i.iccnumber ")
            Else
                ' For other banks, there is no clearingbranches join. A non-own-branch row
                ' qualifies only when the branch's NotAvailLocalClearing flag is 1.
                strBuilder.Append("select c.callingcode,i.icctype, i.iccnumber,i.iccdate,i.iccyear, u.alphacode as operator , i.creditamount,i.draweebranchname  ")
                strBuilder.Append(" from icc i left outer join billscontrol c on i.icctype=c.code left outer join users u on i.operator  = u.code ")
                strBuilder.Append(" INNER JOIN BRANCHMASTER BR ON I.BRANCHCODE = BR.CODE ")
                strBuilder.Append(" where " & mIsnullForSQL & "(i.isbookingauthorised,0)=1 " & _
                                  "and " & mIsnullForSQL & "(i.realisationauthorised ,0)=0 " & _
                            "and i.iccindicator in (1,7) " & _
                            "and i.branchcode = " & branchCode)
                strBuilder.Append(" and (i.BatchId=0 or i.BatchId is null) " & _
                "and (" & mIsnullForSQL & "(i.draweeonownbranch,0) <> 0  ")
                strBuilder.Append(" OR (" & mIsnullForSQL & "(BR.NotAvailLocalClearing,0)=1 " & _
                "AND " & mIsnullForSQL & "(i.draweeonownbranch,0)=0)) ")
                strBuilder.Append(" order by i.icctype,i.iccnumber")
            End If
            GetICCRealizationRecords = OpenDataTable(strBuilder.ToString, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetICCRealizationRecords", gModuleName, True)
        Finally
            ' The builder is released in Finally, which runs after the return value is already
            ' assigned.
            strBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts booking-authorised ICC rows of a branch for one ICC date, with the drawee on the own
    ''' branch, that are not yet both realisation-authorised and remitted. A row with authorised
    ''' realisation but no remittance still counts.
    ''' </summary>
    Public Function OwnBrICCRealiseorRemtPending(ByVal pBranchCode As Integer, ByVal pDespatchSchDate As Object) As Integer
        Try
            Dim obj As Object
            Dim sSql As String
            sSql = " select count(*) from icc where branchcode = " & pBranchCode & " and iccdate = '" & _
                    GetDateStringForSQL(CDate(pDespatchSchDate), False) & "' " & _
            " and draweeonownbranch=1 and " & GetIsNullForSQL() & "(isbookingauthorised,0) <> 0  and " & _
             "iccindicator<>9 and iccindicator<>10 and iccindicator<>11  and (" & _
             GetIsNullForSQL() & "(realisationauthorised,0) = 0 or " & GetIsNullForSQL() & "(ischqremitted,0)=0) "

            obj = ExecuteScalar(sSql, True)
            ' A Nothing scalar becomes 0. Otherwise the count is converted to Integer on
            ' assignment.
            If IsNothing(obj) Then
                OwnBrICCRealiseorRemtPending = 0
            Else
                OwnBrICCRealiseorRemtPending = obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OwnBrICCRealiseorRemtPending", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Same count as OwnBrICCRealiseorRemtPending, but for rows whose drawee is neither the own
    ''' branch nor a known drawee branch. Both flags must be NULL or 0.
    ''' </summary>
    Public Function OwnBrICCRealiseorRemtPendingOther(ByVal pBranchCode As Integer, ByVal pDespatchSchDate As Object) As Integer
        Try
            Dim obj As Object
            Dim sSql As String
            sSql = " select count(*) from icc where branchcode = " & pBranchCode & " and iccdate = '" & _
                    GetDateStringForSQL(CDate(pDespatchSchDate), False) & "' " & _
                    " and ((" & GetIsNullForSQL() & "(DraweeonOwnBranch,0)=0 and " & GetIsNullForSQL() & "(Draweebranchcode,0)=0) ) and " & GetIsNullForSQL() & "(isbookingauthorised,0) <> 0  and " & _
                    "iccindicator<>9 and iccindicator<>10 and iccindicator<>11  and (" & _
                    GetIsNullForSQL() & "(realisationauthorised,0) = 0 or " & GetIsNullForSQL() & "(ischqremitted,0)=0) "

            obj = ExecuteScalar(sSql, True)
            If IsNothing(obj) Then
                OwnBrICCRealiseorRemtPendingOther = 0
            Else
                OwnBrICCRealiseorRemtPendingOther = obj
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OwnBrICCRealiseorRemtPendingOther", gModuleName, True)
        End Try
    End Function
End Class
