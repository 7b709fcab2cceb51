' Builds and runs SQL queries over clearing transactions for two jobs: picking cheques to mark as
' returned, and preparing clearing schedule slips. Each function builds a SQL string from its
' arguments, passes it to OpenDataTable and returns the resulting DataTable. Any failure is
' rethrown through LANVOVEXError with the function's name attached. The return-marking functions
' first read the branch's city code through dBranchMaster, so that only clearing branches of that
' city are joined. Their CTS variants also require a matching CTSChqImage1113 row that has a
' return date and reason.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Partial Public Class dClearingTransactions
    Inherits DataCommon

#Region "Constats"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns the individual CTS cheques still open for return marking on one clearing date and
    ''' type. These are cheques with status 2 that are authorised, unlocked, not yet flagged as
    ''' returned, placed in a lot, and whose image record already carries a return date and reason.
    ''' lgClgBank and pChequeNo narrow the list only when they are greater than zero.
    ''' </summary>
    Public Function GetListToMarkReturnCTS(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal pChequeNo As Integer) As DataTable

        Dim tblClgTrns As DataTable = Nothing
        Dim sSQL As String
        Dim iCityCode As Short
        Dim IsHOOrRegionalOffice As Boolean
        Dim dBr As dBranchMaster = Nothing

        Try

            dBr = New dBranchMaster

            tblClgTrns = dBr.GetRecord(iBranchId)
            If tblClgTrns.Rows.Count > 0 Then
                ' A DBNull city code becomes 0, and this value later restricts the clearing-branch
                ' join, so a branch without a city only matches clearing branches whose citycode
                ' is 0.
                iCityCode = IIf(IsDBNull(tblClgTrns.Rows(0)("CityCode")), 0, tblClgTrns.Rows(0)("CityCode"))
            End If

            ' For a head-office branch the branchcode condition added below is skipped, so the
            ' list covers cheques of every branch.
            If IIf(IsDBNull(tblClgTrns.Rows(0)("BrType")), 0, tblClgTrns.Rows(0)("BrType")) = Enums.EnumClass.BranchTypeEnum.HeadOffice Then
                IsHOOrRegionalOffice = True
            Else
                IsHOOrRegionalOffice = False
            End If
            tblClgTrns = Nothing

            ' Status is wrapped in the database's null-default function so that a NULL status is
            ' read as 0 and therefore excluded.
            sSQL = " where a.acno=ct.acno and " & GetIsNullForSQL() & "(ct.status,0)=2 and ct.authorised=1 and ct.locktrn=0 and ct.returnindicator=0 and ct.clgtype=" & iClgTp & " and ct.trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "' and ct.lotno>0"

            If Not IsHOOrRegionalOffice Then sSQL &= " and ct.branchcode=" & iBranchId

            If lgClgBank > 0 Then sSQL &= " and ct.bankcode=" & lgClgBank
            If pChequeNo > 0 Then sSQL &= " and ct.chequenumber=" & pChequeNo

            ' The WHERE text built above is appended after the FROM list, so every optional filter
            ' added to it must keep its leading " and ".
            sSQL = "select ct.auto,ct.acno,a.name,ct.particulars,ct.amount,ct.chequenumber,ct.chequedate,cbr.name as cbrnm,ct.branchcode from clearingtransactions ct,accounts a,clearingbranches cbr, CTSChqImage1113 t " & sSQL & " and cbr.code=ct.clgbranch and cbr.bankcode=ct.bankcode and cbr.citycode=" & iCityCode
            ' The inner join on CTSAuto drops any cheque that has no image row or whose image row
            ' lacks a return date or reason.
            sSQL &= " and ct.CTSAuto=t.auto and  t.ReturnDate is not null and t.returnreason is not null "
            sSQL &= " order by ct.auto"

            GetListToMarkReturnCTS = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturnCTS", gModuleName, True)
        Finally
            dBr = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Summarises, by transaction date and clearing type, one branch's non-CTS cheques still
    ''' awaiting return marking. Each row gives the total amount and the cheque count, with the
    ''' newest date first.
    ''' </summary>
    Public Function GetListToMarkReturnGroup(ByVal iBranchId As Integer) As DataTable

        Dim tblClgTrns As DataTable
        Dim sSQL As String
        Dim sString As String
        Dim iCityCode As Short
        Dim dBr As dBranchMaster = Nothing

        Try

            dBr = New dBranchMaster

            tblClgTrns = dBr.GetRecord(iBranchId)
            If tblClgTrns.Rows.Count > 0 Then
                iCityCode = IIf(IsDBNull(tblClgTrns.Rows(0)("CityCode")), 0, tblClgTrns.Rows(0)("CityCode"))
            End If
            tblClgTrns = Nothing

            sString = " where a.acno=ct.acno and " & GetIsNullForSQL() & "(ct.status,0)=2 and ct.authorised=1 and ct.locktrn=0 and ct.returnindicator=0 and ct.branchcode=" & iBranchId & " and ct.lotno>0"

            sSQL = "select ct.trndate, ct.clgtype,sum(ct.amount) totalamount,count(ct.chequenumber) totalvouchers from clearingtransactions ct,accounts a,clearingbranches cbr" & sString & " and cbr.code=ct.clgbranch and cbr.bankcode=ct.bankcode and cbr.citycode=" & iCityCode
            ' A CTSAuto that is NULL or 0 keeps only cheques with no CTS image link, which
            ' separates this list from the CTS version below.
            sSQL = sSQL & " and " & GetIsNullForSQL() & "(ct.CTSAuto,0) = 0 "
            sSQL &= " Group by  ct.trndate, ct.clgtype order by ct.trndate desc"
            GetListToMarkReturnGroup = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturnGroup", gModuleName, True)
        Finally
            dBr = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Gives the same date and type summary as GetListToMarkReturnGroup, but for CTS cheques whose
    ''' image record already has a return date and reason.
    ''' </summary>
    Public Function GetListToMarkReturnGroupCTS(ByVal iBranchId As Integer) As DataTable

        Dim tblClgTrns As DataTable
        Dim sSQL As String
        Dim sString As String
        Dim iCityCode As Short
        Dim dBr As dBranchMaster = Nothing

        Try

            dBr = New dBranchMaster

            tblClgTrns = dBr.GetRecord(iBranchId)
            If tblClgTrns.Rows.Count > 0 Then
                iCityCode = IIf(IsDBNull(tblClgTrns.Rows(0)("CityCode")), 0, tblClgTrns.Rows(0)("CityCode"))
            End If
            tblClgTrns = Nothing

            sString = " where a.acno=ct.acno and " & GetIsNullForSQL() & "(ct.status,0)=2 and ct.authorised=1 and ct.locktrn=0 and ct.returnindicator=0 and ct.branchcode=" & iBranchId & " and ct.lotno>0"

            sSQL = "select ct.trndate, ct.clgtype,sum(ct.amount) totalamount,count(ct.chequenumber) totalvouchers from clearingtransactions ct,accounts a,clearingbranches cbr , CTSChqImage1113 t "
            sSQL = sSQL & sString & " and cbr.code=ct.clgbranch and cbr.bankcode=ct.bankcode and cbr.citycode=" & iCityCode
            sSQL &= " and ct.CTSAuto=t.auto and  t.ReturnDate is not null and t.returnreason is not null "
            sSQL &= " Group by  ct.trndate, ct.clgtype order by ct.trndate desc"
            GetListToMarkReturnGroupCTS = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToMarkReturnGroupCTS", gModuleName, True)
        Finally
            dBr = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Lists cheques already flagged as returned (returnindicator 1) for one date, clearing type,
    ''' clearing bank and presenting branch, ordered by auto.
    ''' </summary>
    Public Function GetAlreadyReturnMarkedList(ByVal iBranchId As Integer, ByVal vrClgDate As Object, ByVal iClgTp As Short, ByVal lgClgBank As Integer, ByVal lgClgBranch As Integer) As DataTable
        Dim sString As String
        Dim sSQL As String

        Try
            sString = " where a.acno=ct.acno and " & GetIsNullForSQL() & "(ct.status,0)=2 and ct.authorised=1 and ct.locktrn=0 and ct.returnindicator=1 and ct.clgtype=" & iClgTp & " and ct.trndate='" & GetDateStringForSQL(CDate(vrClgDate), False) & "' and ct.bankcode=" & lgClgBank & " and ct.branchcode=" & iBranchId
            ' When a specific clearing branch is given, clearingbranches is not joined and no
            ' branch-name column comes back. Otherwise every branch of the bank is listed with
            ' cbr.name, matched on code and bank code but not on city.
            If lgClgBranch > 0 Then
                sSQL = "select ct.auto,ct.acno,a.name,ct.particulars,ct.amount,ct.chequenumber,ct.chequedate from clearingtransactions ct,accounts a" & sString & " and ct.clgbranch=" & lgClgBranch
            Else
                sSQL = "select ct.auto,ct.acno,a.name,ct.particulars,ct.amount,ct.chequenumber,ct.chequedate,cbr.name from clearingtransactions ct,accounts a,clearingbranches cbr" & sString & " and cbr.code=ct.clgbranch and cbr.bankcode=ct.bankcode"
            End If
            sSQL &= " order by ct.auto"
            GetAlreadyReturnMarkedList = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAlreadyReturnMarkedList", gModuleName, True)
        End Try

    End Function

    '15-Aug-2018 (Add Home Clearing Parameter 1-> No Home to get only investad, 2 -> Home Clearing Bank)
    Public Function GetListForSchdSlip(ByVal pBranchList As String, ByVal OnlyAuthoRcds As Boolean, ByVal pCityCode As String, Optional ByRef IsSlips As Object = Nothing, Optional ByVal homeClearing As Short = 2) As DataTable

        ' Counts and totals transactions with CrDr 2, Type below 26 or equal to 30, Status 0 and a
        ' positive LotNo, for the given cities and branches, grouped by date and clearing type.
        Dim sSQL As String

        Try

            ' ToNumberList normalises both lists before they are placed inside IN (...).
            pCityCode = ToNumberList(pCityCode)
            pBranchList = ToNumberList(pBranchList)

            ' When IsSlips is omitted, rows are per date and clearing type and LotNo is the
            ' constant 0. When any value is passed, LotNo becomes a grouping column, so each lot
            ' gets its own row.
            If IsNothing(IsSlips) Then
                ' Oracle formats the date as DD/MON/YYYY, while other databases use CONVERT style
                ' 103 (dd/mm/yyyy). Either way BookingDate comes back as text.
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSQL = "Select to_char(CT.TrnDate , 'DD/MON/YYYY')   As BookingDate,"
                Else
                    sSQL = "Select convert(char(10),CT.TrnDate,103)     As BookingDate,"
                End If
                sSQL = sSQL & " CT.ClgType,Count(CT.Auto) As NoofCheque, SUM(CT.Amount) As ClgAmount,0 As LotNo From ClearingTransactions CT,BranchMaster B,Cities C Where CT.CrDr = 2 And (CT.Type < 26 Or CT.Type = 30) And CT.Status = 0 And CT.LotNo>0 And B.CityCode=C.Code And C.Code In (" & pCityCode & ") And CT.BranchCode=B.Code"
                sSQL &= " And CT.BranchCode In (" & pBranchList & ")"

            Else
                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSQL = "Select to_char(CT.TrnDate , 'DD/MON/YYYY')   As BookingDate,"
                Else
                    sSQL = "Select convert(char(10),CT.TrnDate,103)     As BookingDate,"
                End If
                sSQL = sSQL & " CT.ClgType,Count(Auto) As NoofCheque, Sum(CT.Amount) As ClgAmount,CT.LotNo From ClearingTransactions CT,BranchMaster B,Cities C Where CT.Crdr = 2 And (CT.Type < 26 Or CT.Type = 30) And CT.Status = 0 And CT.LotNo>0 And B.CityCode=C.Code And C.Code In (" & pCityCode & ") And CT.BranchCode=B.Code"
                sSQL &= " And CT.BranchCode In (" & pBranchList & ")"
            End If
            If OnlyAuthoRcds Then sSQL &= " And CT.Authorised=1"

            ' A homeClearing of 2 applies no bank filter. Any other value keeps only banks whose
            ' isselfbank, with NULL read as 0, equals it; for example, 0 keeps banks whose flag is
            ' 0 or NULL.
            If homeClearing <> 2 Then
                sSQL &= " and ct.bankcode in (select code from clearingbanks where " & GetIsNullForSQL() & "(isselfbank,0)=" & homeClearing & ") "
            End If

            If IsNothing(IsSlips) Then
                sSQL &= " Group By CT.TrnDate,CT.ClgType Order By CT.TrnDate,CT.ClgType"
            Else
                sSQL &= " Group By CT.TrnDate,CT.ClgType,CT.LotNo Order By CT.TrnDate,CT.ClgType,CT.LotNo"
            End If

            ' Unlike the other functions, the result table is given an empty name here.
            GetListForSchdSlip = OpenDataTable(sSQL, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSchdSlip", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the distinct bank, branch and lot combinations used for slip scheduling. With
    ''' showClrBankList it returns only the cities' clearing banks, with empty branch, branch-name
    ''' and lot columns. In both cases isselfbank defaults to 0.
    ''' </summary>
    Public Function GetBank_BranchListForSlipSchd(ByVal pBranchList As String, ByVal vrBkDateClgTpLst As Object, _
                                            ByVal vrClgHsLst As Object, ByVal strLots As String, _
                                            ByVal pCityCode As String, Optional ByVal showClrBankList As Boolean = False) As DataTable
        Dim I As Integer
        Dim sWhere As String = ""
        Dim sSQL As String
        Dim ArrTmp As Object
        Dim ArrRow As Object
        Dim Max As Integer

        Try
            pCityCode = ToNumberList(pCityCode)
            If showClrBankList Then
                sSQL = " select distinct  cb.code as bank,cb.name as bankname,'' as branch,'' as branchname,'' lotno," & GetIsNullForSQL() & "(cb.isselfbank,0) isselfbank from clearingbanks cb where cb.citycode in (" & pCityCode & ")"
            Else
                ' Only transactions with status 0, CrDr 2, authorised, and Type below 26 or equal
                ' to 30 are included, and both the bank and the clearing branch must belong to the
                ' given cities.
                sSQL = "select distinct c.bankcode as bank,cb.name as bankname,c.clgbranch as branch,cbr.name as branchname,c.lotno," & GetIsNullForSQL() & "(cb.isselfbank,0) isselfbank" &
                " from clearingtransactions c,clearingbanks cb, clearingbranches cbr where c.bankcode = cbr.bankcode and c.clgbranch = cbr.code and c.bankcode = cb.code" &
                " and c.status = 0 and crdr = 2 and authorised = 1 and (type < 26 or type = 30) and cb.citycode in (" & pCityCode & ") and cbr.citycode in (" & pCityCode & ")"
                sSQL = sSQL & " and c.branchcode in (" & ToNumberList(pBranchList) & ")"

                ' vrBkDateClgTpLst holds "date^clgtype" entries separated by "|". A nonzero length
                ' converts to True.
                If vrBkDateClgTpLst.ToString.Length Then
                    sSQL = sSQL & " And "
                    sWhere = "("
                    ArrTmp = Split(CStr(vrBkDateClgTpLst), "|")
                    ' The loop stops at UBound-1, so the list is expected to end with "|". For
                    ' example, "d1^1|d2^2|" splits into three elements, giving UBound 2 and Max 2,
                    ' and both pairs are read. A single entry with no separator gives UBound 0, so
                    ' Max is forced to 1 and that entry is still read.
                    If UBound(ArrTmp) = 0 Then
                        Max = 1
                    Else
                        Max = UBound(ArrTmp)
                    End If
                    For I = 0 To Max - 1
                        ArrRow = Split(ArrTmp(I), "^")
                        ' Each pair becomes "(c.trndate='…' and c.clgtype=n)". Pairs are joined
                        ' with or, and ")" closes the group after the last one, so all date
                        ' conditions form one bracketed alternative.
                        sWhere = sWhere & "(c.trndate='" & GetDateStringForSQL(CDate(ArrRow(0)), False) & "'" & " and c.clgtype=" & CShort(Trim(ArrRow(1))) & ") "
                        If I <> Max - 1 Then
                            sWhere = sWhere & " or "
                        Else
                            sWhere = sWhere & ")"
                        End If
                    Next I
                End If

                ' The same trailing-"|" convention applies here, and a list with no separator adds
                ' no clearing-house filter. Each value from 1 to 4 requires the bank's matching
                ' clghouse flag to be 1, several values must all hold, and any other value adds
                ' nothing.
                ArrTmp = Split(CStr(vrClgHsLst), "|")
                If UBound(ArrTmp) Then
                    For I = 0 To UBound(ArrTmp) - 1
                        If ArrTmp(I) = 1 Then sWhere = sWhere & " and cb.clghouse1=1 "
                        If ArrTmp(I) = 2 Then sWhere = sWhere & " and cb.clghouse2=1 "
                        If ArrTmp(I) = 3 Then sWhere = sWhere & " and cb.clghouse3=1 "
                        If ArrTmp(I) = 4 Then sWhere = sWhere & " and cb.clghouse4=1 "
                    Next I
                End If

                ' If the date list was empty, sWhere is either empty or begins with " and" from
                ' the clearing-house part, so it can be appended directly in every case.
                sSQL = sSQL & sWhere
                ' The lot filter is applied only when strLots is non-empty, and is normalised the
                ' same way as the other number lists.
                If strLots <> "" Then sSQL = sSQL & " and c.lotno in (" & ToNumberList(strLots) & ")"
            End If

            GetBank_BranchListForSlipSchd = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBank_BranchListForSlipSchd", gModuleName, True)
        End Try

    End Function

#End Region

End Class
