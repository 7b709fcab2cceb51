' Keeps the clearing-house receipt records in ChequesRecdClgHouse and moves the related
' InwardClearingFile, BankWiseCheques and BranchWiseCheques rows through numbered statuses.
' InwardClearingFile rows of a header go from null/0 to 1 when bank-wise details are saved, from 1
' to 2 when branch-wise details are saved, and from 2 to 3 when MarkAsDespToBrn dispatches them.
' MarkChequesRecdByBranchForServiceBranch then flags branch-wise rows as received. Each
' multi-statement method opens one connection and transaction with GetTransactionObject, commits
' only after every step, rolls back on any error, and closes the connection in Finally. The
' lookups filter by entry branch, city, clearing date, clearing type or MICR file name.
Imports System.Data.Common
Imports System.Transactions

Public Class dChequesRecdClgHouse : Inherits DataCommon
    Private Const TableName As String = "ChequesRecdClgHouse"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequesRecdClgHouse"

    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            ' A blank query defaults to the table's select filtered on the auto key, and the built
            ' text is handed back through the ByRef sQuery.
            If sQuery.Trim = "" Then sQuery = dbHelper.GetSelectQuery(dChequesRecdClgHouse.TableName) & " where auto=" & lgAuto
            Return Me.OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim RtnAuto As Integer
            Dim RtnVal As Boolean

            ' Only rows in the Added state are numbered, with consecutive values starting from the
            ' number GetNextAutoNo returns. For example, a start of 50 and three new rows gives
            ' 50, 51 and 52. Existing rows keep their Auto.
            RtnAuto = GetNextAutoNo(dChequesRecdClgHouse.TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = RtnAuto
                    RtnAuto = RtnAuto + 1
                End If
            Next
            RtnVal = UpdateDataTable(dt, True)
            InsertUpdateRecord = RtnVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecordBatch(ByRef dt As DataTable, ByVal dtInwFile As DataTable) As Boolean
        Dim RtnAuto, RtnAutoDet As Integer
        Dim cn As DbConnection = Nothing
        Dim tx As DbTransaction = Nothing
        Dim rtnvalue As Boolean

        Try
            ' Numbering happens before the transaction is opened, so it is not covered by the
            ' rollback below.
            RtnAuto = GetNextAutoNo(dChequesRecdClgHouse.TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = RtnAuto
                    RtnAuto = RtnAuto + 1
                End If
            Next

            ' Detail rows are numbered against dtInwFile.TableName, so that name must be the
            ' database table the rows belong to.
            RtnAutoDet = GetNextAutoNo(dtInwFile.TableName)
            For Each dr As DataRow In dtInwFile.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = RtnAutoDet
                    If dtInwFile.TableName.ToUpper = "InwardClearingFile".ToUpper Then
                        ' New InwardClearingFile rows are linked to the first header row's Auto.
                        ' That value is either the number just assigned or the stored one if the
                        ' header already existed. This requires dt to hold at least one row.
                        dr("ClgHouseID") = dt.Rows(0)("Auto")
                    End If
                    RtnAutoDet = RtnAutoDet + 1
                End If
            Next

            tx = GetTransactionObject(cn)
            ' The header is saved first, inside the transaction, and the status updates below key
            ' on its Auto.
            UpdateDataTable(dt, True, cn, tx)
            Dim sQuery As String
            If dtInwFile.TableName.ToUpper = "BankWiseCheques".ToUpper Then
                For Each dr As DataRow In dtInwFile.Rows
                    ' For each bank-wise detail row, the header's InwardClearingFile rows for that
                    ' BankCode move from null or 0 to status 1. Val turns a non-numeric code into
                    ' 0.
                    sQuery = "UPDATE InwardClearingFile SET status=1 WHERE ClgHouseID=" & dt.Rows(0)("Auto") & " AND ClgBankCd=" & Val(dr("BankCode").ToString) & " and (Status is null or status=0)"
                    ExecuteQuery(sQuery, cn, tx)
                Next
            ElseIf dtInwFile.TableName.ToUpper = "BranchWiseCheques".ToUpper Then
                For Each dr As DataRow In dtInwFile.Rows
                    ' For each branch-wise detail row, the header's InwardClearingFile rows for
                    ' that own-branch code move from status 1 to 2. Rows not yet at 1 are left
                    ' alone.
                    sQuery = "UPDATE InwardClearingFile SET status=2 WHERE ClgHouseID=" & dt.Rows(0)("Auto") & " AND OwnBrCd=" & Val(dr("ColOwnBrCd").ToString) & " and status = 1"
                    ExecuteQuery(sQuery, cn, tx)
                Next
                ' ColOwnBrCd is only read by the updates above and is dropped before the table is
                ' saved.
                dtInwFile.Columns.Remove("ColOwnBrCd")
            End If
            ' Any other detail table name skips the status updates and is only saved. The commit
            ' follows, so header, statuses and details succeed or fail together.
            UpdateDataTable(dtInwFile, True, cn, tx)
            tx.Commit()

            Return True
        Catch ex As Exception
            Try
                ' A failure during rollback is swallowed so the original exception is the one
                ' wrapped and rethrown.
                If tx IsNot Nothing Then tx.Rollback()
            Catch innerEx As Exception
            End Try
            Throw LANVOVEXError(ex, "InsertUpdateRecordBatch", gModuleName, True)
        Finally
            tx = Nothing
            If Not IsNothing(cn) Then
                If cn.State = ConnectionState.Open Then cn.Close()
            End If
            cn = Nothing
        End Try

        Return rtnvalue
    End Function

    Public Function MarkAsDespToBrn(ByVal pServiceBr As Integer, ByVal pBranchesArr As String, ByVal pFileNameArr As String, ByVal pCityCode As Short,
                                ByVal pClgDate As Object, ByVal pClgType As Short, ByVal pSendOpr As Integer, ByVal strCityList As String, ByVal pNodeId As Integer, ByVal pDataList As String, ByVal pMICRFileName As String) As Boolean
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim tx As System.Data.Common.DbTransaction = Nothing
        Dim rtnVal As Integer
        Dim sQuery As String
        Dim dt As DataTable
        Dim RtnValue As Boolean
        Try
            Dim arrBranches() As String
            Dim arrCityList() As String
            Dim arrGenFileNames() As String
            Dim arrFileName() As String
            Dim arrClgResult() As String
            Try
                ' pBranchesArr, pFileNameArr and strCityList are parallel pipe-separated lists
                ' read by the same index. For example, "12|15", "a.txt|b.txt" and "3|3" give
                ' branch 12 file a.txt in city 3. The file and city lists need at least as many
                ' entries as the branch list, or the indexing fails and everything rolls back.
                arrBranches = Split(pBranchesArr, "|")
                arrGenFileNames = Split(pFileNameArr, "|")
                arrCityList = Split(strCityList, "|")
                tx = GetTransactionObject(cn)
                sQuery = dbHelper.GetSelectQuery(dChequesRecdClgHouse.TableName) & " Where EntryBranchCode=" & pServiceBr &
                            " And ClgDate='" & GetDateStringForSQL(CDate(pClgDate), False) & "' And ClgType=" & pClgType & " And UPPER(MICRFileName)='" & pMICRFileName.Trim.ToUpper.Replace("'", "''") & "'"

                ' The header is read inside the same transaction by entry branch, clearing date,
                ' type and case-insensitive MICR file name.
                dt = OpenDataTable(sQuery, cn, tx, dChequesRecdClgHouse.TableName)
                ' With no matching header it returns False before any update, and nothing is
                ' committed.
                If dt.Rows.Count = 0 Then Return False

                For i = 0 To UBound(arrBranches)
                    sQuery = "Update BranchWiseCheques Set SendToBranch=1,Status=1,SendOpr=" & pSendOpr & " ,GeneratedFileName='" & arrGenFileNames(i).Replace("'", "''") & "' Where EntryBranchCode=" & pServiceBr &
                                " And CityCode=" & Val(arrCityList(i)) & " And ClgDate='" & GetDateStringForSQL(CDate(pClgDate), False) & "' And ClgType=" & pClgType & " And BranchCode = " & Val(arrBranches(i))
                    rtnVal = Me.ExecuteQuery(sQuery, cn, tx)
                Next i

                ' Bank-wise rows use the single pCityCode, not the per-branch city list, and are
                ' not filtered by branch.
                sQuery = "Update BankWiseCheques Set Send=1,Status=1,SendOpr=" & pSendOpr & " Where EntryBranchCode=" & pServiceBr &
                                " And CityCode=" & pCityCode & " And ClgDate='" & GetDateStringForSQL(CDate(pClgDate), False) & "' And ClgType=" & pClgType
                rtnVal = Me.ExecuteQuery(sQuery, cn, tx)

                ' Only the first matching header row is marked as sent and dispatched, and its
                ' Auto drives the status 2 to 3 updates below.
                dt.Rows(0)("Send") = 1
                dt.Rows(0)("Status") = 1
                dt.Rows(0)("SendOpr") = pSendOpr
                dt.Rows(0)("BranchWiseDataDispatched") = 1
                UpdateDataTable(dt, True, cn, tx)

                arrClgResult = Split(pDataList, "|")
                ' Each pipe-separated entry of pDataList has "^"-separated fields, and the fourth
                ' field (index 3) is the own-branch code. The loop stops one short of the last
                ' piece, so a list like "a^b^c^12|" updates only branch 12.
                For i = 0 To UBound(arrClgResult) - 1
                    arrFileName = Split(arrClgResult(i), "^")
                    sQuery = "UPDATE InwardClearingFile SET status=3 WHERE ClgHouseID=" & dt.Rows(0)("Auto") & " AND OwnBrCd=" & Val(arrFileName(3)) & " and status = 2"
                    rtnVal = ExecuteQuery(sQuery, cn, tx)
                Next

                tx.Commit()
                RtnValue = True

            Catch ex As Exception
                Try
                    If tx IsNot Nothing Then tx.Rollback()
                Catch innerEx As Exception
                End Try
                Throw LANVOVEXError(ex, "MarkAsDespToBrn", gModuleName, True)
            End Try
        Finally
            tx = Nothing
            If Not IsNothing(cn) Then
                If cn.State = ConnectionState.Open Then cn.Close()
            End If
            cn = Nothing
        End Try
        ' True only after the commit succeeds. Failures are thrown rather than returned.
        Return RtnValue
    End Function

    Public Function MarkChequesRecdByBranchForServiceBranch(ByVal dtInwFile As DataTable, ByVal lngClgHouseAuto As Long, ByVal intCityCd As Short, ByVal dtClgDate As Date, ByVal intClgType As Integer, Optional ByVal intBranchCode As Integer = 0) As Boolean
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim tx As System.Data.Common.DbTransaction = Nothing
        Dim rtnVal As Integer
        Try
            Dim sQuery As String
            Try
                tx = GetTransactionObject(cn)
                ' Only branch-wise rows of this header that were sent to the branch and have
                ' status 1 (null counted as 0) are marked received.
                sQuery = "update BranchWiseCheques set  RecdByBranch=1 " &
                    "where ClgType = " & intClgType & " and ClgAuto= " & lngClgHouseAuto &
                    " and ClgDate='" & GetDateStringForSQL(dtClgDate, False) & "' AND SendToBranch=1 AND ISNULL(Status,0)=1"
                ' A branch code of 0 or less leaves the branch filter off, so every qualifying
                ' branch of the header is marked.
                If intBranchCode > 0 Then sQuery = sQuery & " and BranchCode= " & intBranchCode
                rtnVal = Me.ExecuteQuery(sQuery, cn, tx)
                ' The caller's InwardClearingFile table is saved in the same transaction as the
                ' received flag.
                Me.UpdateDataTable(dtInwFile, True, cn, tx)
                tx.Commit()
                MarkChequesRecdByBranchForServiceBranch = True
            Catch ex As Exception
                Try
                    If tx IsNot Nothing Then tx.Rollback()
                Catch innerEx As Exception
                End Try
                Throw LANVOVEXError(ex, "MarkChequesRecdByBranchForServiceBranch", gModuleName, True)
            End Try
        Finally
            tx = Nothing
            If Not IsNothing(cn) Then
                If cn.State = ConnectionState.Open Then cn.Close()
            End If
            cn = Nothing
        End Try
    End Function

    Public Function GetRecordByCity_Tp_Dt(ByVal intCityCode As Short, ByVal vrClgDate As Date, ByVal intClgTp As Short, ByVal lgBranchId As Integer) As DataTable
        Try
            Dim sQuery As String
            ' Returns headers still pending dispatch: not sent, or with a null or 0 status.
            sQuery = dbHelper.GetSelectQuery("chequesrecdclghouse") & " where  citycode=" & intCityCode & " and clgtype=" & intClgTp & " and clgdate='" & GetDateStringForSQL(vrClgDate, False) & "' and entrybranchcode=" & lgBranchId & " and (send=0 or (status is null or status=0))"
            Dim dt As DataTable = Me.OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True)
            GetRecordByCity_Tp_Dt = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCity_Tp_Dt", gModuleName, True)
        End Try
    End Function

    Public Function GetListForSendingToBranches(ByVal intCityCode As Short, ByVal vrClgDate As Date, ByVal intClgTp As Short, ByVal lgBranchId As Integer, ByRef sRtnMainEntry As String, ByRef sRtnBankEntries As String, ByRef sRtnBranchEntries As String) As Boolean
        Try
            Dim sQuery As String
            ' The same pending-header filter as GetRecordByCity_Tp_Dt, limited to Auto,
            ' NoofCheques and Amount. GetStrings flattens the result with "^" and "|" into the
            ' ByRef output.
            sQuery = "SELECT Auto,NoofCheques,Amount FROM ChequesRecdClgHouse WHERE CityCode=" & intCityCode & " AND ClgType=" & intClgTp & " AND ClgDate='" & GetDateStringForSQL(vrClgDate, False) & "' AND EntryBranchCode=" & lgBranchId & " AND (Send=0 OR (Status is null or Status=0))"
            sRtnMainEntry = GetStrings(OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True), "^", "|")

            ' Bank-wise rows are joined to Clearingbanks by code and filtered on the bank's city.
            ' Unsent rows are kept unless their status is 9, and they are ordered by bank code.
            sQuery = "SELECT b.Auto,cb.Code,cb.Name,b.NoofCheques,b.Amount FROM BankWiseCheques b,Clearingbanks cb WHERE cb.code=b.bankcode and cb.citycode=" & intCityCode & " AND ClgType=" & intClgTp & " AND ClgDate='" & GetDateStringForSQL(vrClgDate, False) & "' AND b.EntryBranchcode=" & lgBranchId & " AND (b.Status is null or b.Status<>9) AND b.Send=0 ORDER BY cb.Code"
            sRtnBankEntries = GetStrings(OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True), "^", "|")

            ' Branch-wise rows are joined to branchmaster and filtered on the branch's city. They
            ' are kept when pending or not yet sent, but only if not yet received. Branch code
            ' 9999 is excluded, and rows are ordered by branch code.
            sQuery = "select b.auto,br.code,br.name,b.noofcheques,b.amount " &
                        "from branchwisecheques b,branchmaster br " &
                        "where br.code=b.branchcode and br.citycode=" & intCityCode & " and b.entrybranchcode=" & lgBranchId & " and b.clgtype=" & intClgTp & " and b.clgdate='" & GetDateStringForSQL(vrClgDate, False) & "' and ((b.status is null or b.status=0) or b.sendtobranch=0) and br.code<>9999 and b.recdbybranch=0 order by br.code"
            sRtnBranchEntries = GetStrings(OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True), "^", "|")
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSendingToBranches", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' This overload updates only ChequesRecdClgHouse as one statement without a transaction,
    ''' matching by branch, city, date and type with no MICR file filter. It returns True once the
    ''' statement runs without throwing.
    ''' </summary>
    Public Function MarkAsDespToBrn(ByVal pBranchId As Integer, ByVal pCityCode As Short, ByVal pClgDate As Date, ByVal pClgType As Short, ByVal pSendOpr As Integer) As Boolean
        Try
            Dim sQuery As String
            sQuery = "Update ChequesRecdClgHouse Set Send=1,Status=1,SendOpr=" & pSendOpr & " Where EntryBranchCode=" & pBranchId & " And CityCode=" & pCityCode & " And ClgDate='" & GetDateStringForSQL(pClgDate, False) & "' And ClgType=" & pClgType
            Me.ExecuteQuery(sQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAsDespToBrn", gModuleName, True)
        End Try
    End Function

    Public Function GetAlreadySendRecord(ByVal intCityCode As Short, ByVal vrClgDate As Date, ByVal intClgTp As Short, ByVal lgBranchId As Integer) As DataTable
        Try
            Dim sQuery As String
            ' GetIsNullForSQL supplies the database's null-replacement function, so a null status
            ' counts as 0 and only headers with Send=1 and status 1 are returned.
            sQuery = dbHelper.GetSelectQuery(dChequesRecdClgHouse.TableName) & " Where CityCode=" & intCityCode & " And ClgType=" & intClgTp & " And ClgDate='" & GetDateStringForSQL(vrClgDate, False) & "' And EntryBranchCode=" & lgBranchId & " And Send=1 and " & GetIsNullForSQL() & "(Status,0)=1"
            Dim dt As DataTable
            dt = Me.OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlreadySendRecord", gModuleName, True)
        End Try
    End Function

    Public Function CheckMICRFileExists(ByVal pBranchId As Integer, ByVal pFileName As String) As Boolean
        Try
            Dim pRet As String
            Try
                ' The file name is trimmed, upper-cased and quote-doubled, and compared against
                ' the upper-cased stored name, so the check ignores case.
                pRet = ExecuteScalar("Select MICRFileName From ChequesRecdClgHouse Where EntryBranchCode=" & pBranchId & " And UPPER(MICRFileName)='" & pFileName.Trim.ToUpper.Replace("'", "''") & "'", True)
                If Not IsNothing(pRet) Then
                    ' A Nothing or blank result counts as no existing file.
                    If pRet.Trim.Length > 0 Then
                        Return True
                    End If
                End If
                Return False
            Catch ex As Exception
                Throw LANVOVEXError(ex, "CheckMICRFileExists", gModuleName, True)
            End Try
        Finally
        End Try
    End Function

    Public Function GetRecordByDate_Type_FileName(ByVal pBranchId As Integer, ByVal pClgDate As Date, ByVal pClgType As Short, pMICRFileName As String) As DataTable
        Try
            Dim sQuery As String
            ' The same header filter MarkAsDespToBrn uses, run outside any transaction.
            sQuery = dbHelper.GetSelectQuery(dChequesRecdClgHouse.TableName) &
                        " Where EntryBranchCode=" & pBranchId & " And ClgDate='" & GetDateStringForSQL(pClgDate, False) & "' And ClgType=" & pClgType &
                        " And UPPER(MICRFileName)='" & pMICRFileName.Trim.ToUpper.Replace("'", "''") & "'"
            Dim dt As DataTable = Me.OpenDataTable(sQuery, dChequesRecdClgHouse.TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByDate_Type_FileName", gModuleName, True)
        End Try
    End Function

End Class
