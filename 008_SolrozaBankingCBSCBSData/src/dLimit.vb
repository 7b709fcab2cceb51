' Reads and maintains credit limit records, kept per account and limit number in the Limit table,
' using the DataCommon query helpers. The listing and totalling methods build their SQL text for
' either SQL Server or Oracle. Most of them drop rows whose status is 9, and many keep only rows
' with authorised=0. GetLimitDetails, GetLimitDetailsList and GetListForQuery share one renewal
' filter: flags from dBankParameters switch the checks on, and the grace days come from the
' account type. InsertUpdateRecord numbers new rows before saving them. Pass and Reject move a row
' waiting at authorised 1 or 2 to 0 and, unless the limit is against a security line, carry the
' decision to the security and insurance records of the same limit.
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dLimit
       Inherits DataCommon
       ''' <summary>
       ''' Passed with the method name to LANVOVEXError in each catch block, so a rethrown error
       ''' names both the module and the method.
       ''' </summary>
       Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLimit"
       ''' <summary>
       ''' Used as the field-list key for GetFieldNames and as the name of most returned DataTables.
       ''' In the Oracle branch of GetLimitDetailsList it is also the table that is queried.
       ''' </summary>
       Protected Const TableName As String = "Limit"
       ''' <summary>
       ''' Reads one limit row by account and limit number, with every field from GetFieldNames.
       ''' When sQuery is passed it runs as given and AcNo and LimitNo are ignored. Pass and Reject
       ''' read againstsecurityline from this result.
       ''' </summary>
       Public Function GetRecord(ByRef AcNo As Double, ByRef LimitNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
           Try
               Dim strQuery As String
               If IsNothing(sQuery) Then
                   strQuery = "select " & GetFieldNames(TableName) & " from Limit where acno=" & AcNo & " and limitnumber=" & LimitNo
               Else
                   strQuery = sQuery
               End If
               Return OpenDataTable(strQuery, TableName, True)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Clears the staged security and insurance entry rows that one dummy node holds for an
       ''' account, in three deletes with a 180-second timeout each. It returns True once all three
       ''' have run, and a failure in any delete is rethrown, so False never reaches the caller.
       ''' Deleting zero rows is not an error.
       ''' </summary>
       Public Function InitialisePool(ByVal dAcno As Double, ByRef NodeId As Short) As Boolean
           Try
               InitialisePool = False
               Dim sQuery As String
               Dim Condition As String

               ' The account and node condition is shared by all three deletes, so entry rows
               ' tagged with other dummy nodes for this account stay in place; foundInPool looks
               ' for such rows.
               Condition = "acno=" & dAcno & " and dummynode=" & NodeId
               sQuery = "delete from securitydetailsentry where " & Condition
               ExecuteQuery(sQuery, True, 180)
               sQuery = "delete from insurancemasterentry where " & Condition
               ExecuteQuery(sQuery, True, 180)

               sQuery = "delete from insuranceslabdtlentry where " & Condition
               ExecuteQuery(sQuery, True, 180)

               InitialisePool = True
           Catch ex As Exception
               Throw LANVOVEXError(ex, "InitialisePool", gModuleName, True)
           End Try
       End Function
       ''' <summary>
       ''' Lists an account's limits with their security nature and limit nature descriptions.
       ''' OverDraftLimit swaps the amount column for the document effective and renewal dates; any
       ''' other pFieldName returns the amount. A passed sQuery replaces the built text. When DBType
       ''' is neither SQL Server nor Oracle and no sQuery is given, the query text stays empty.
       ''' </summary>
       Public Function GetList(ByRef AcNo As Double, Optional ByRef pFieldName As LimitListForEnum = LimitListForEnum.LoanLimit, Optional ByRef sQuery As Object = Nothing) As DataTable
           Try
               Dim strQuery As String = ""
               If IsNothing(sQuery) Then
                   ' Both forms keep limits that have no matching security nature or limit nature
                   ' row, with null descriptions. SQL Server does this with a right outer join
                   ' from securitynature, and Oracle with the (+) marker on securitynature next to
                   ' an ANSI left join to limitnature.
                   If DBType = DataBaseTypeEnum.SQLSERVER Then
                       If pFieldName = LimitListForEnum.OverDraftLimit Then
                           strQuery = "select l.limitnumber,l.DocEffectiveDate,l.DocRenewalDate, " & _
                               " l.drawingpower,l.stockvalue,s.descr as secnature,ln.descr as limnature from securitynature s right outer join  Limit l on " & _
                               " l.securitycode=s.code left outer join limitnature ln  on l.nature=ln.code where  l.acno=" & AcNo
                       Else
                           strQuery = "select l.limitnumber,l.amount,l.drawingpower,l.stockvalue,s.descr as secnature,ln.descr as limnature from " & _
                               " securitynature s right outer join Limit l on l.securitycode=s.code " & _
                               " left outer join limitnature ln  on l.nature=ln.code where l.acno=" & AcNo
                       End If
                   ElseIf DBType = DataBaseTypeEnum.Oracle Then
                       If pFieldName = LimitListForEnum.OverDraftLimit Then
                           strQuery = "select l.limitnumber,l.DocEffectiveDate,l.DocRenewalDate, " & _
                               "l.drawingpower,l.stockvalue,s.descr as secnature,ln.descr as limnature from Limit l LEFT OUTER JOIN limitnature ln ON l.nature=ln.code ," & _
                               "securitynature s" & _
                               " where l.securitycode=s.code (+)  and l.acno=" & AcNo
                       Else
                           strQuery = "select l.limitnumber,l.amount,l.drawingpower,l.stockvalue,s.descr as secnature,ln.descr as limnature from" & _
                               " Limit l LEFT OUTER JOIN limitnature ln ON l.nature=ln.code ," & _
                               "securitynature s where l.securitycode=s.code(+) and l.acno=" & AcNo
                       End If
                   End If
               Else
                   strQuery = sQuery
               End If
               Return OpenDataTable(strQuery, TableName, True)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetList", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Numbers the added rows and then saves every change in the table with one UpdateDataTable
       ''' call, returning that call's result. Each added row needs its AcNo set beforehand, because
       ''' AcNo picks both the numbering group and the database lookup.
       ''' </summary>
       Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
           Try
               Dim row As DataRow
               ' Keyed by account number and created anew on each call, so only the database
               ' carries numbering from earlier saves.
               Dim lastNo As New Dictionary(Of Double, Integer)
               For Each row In rs.Rows
                   If row.RowState = DataRowState.Added Then
                       ' Only added rows are numbered; existing rows keep their LimitNumber. The
                       ' number comes from rows already saved for the account and from rows
                       ' numbered earlier in this call.
                       row.Item("LimitNumber") = NextNumberInSave(lastNo, CDbl(row.Item("AcNo")), Function() GetNextLimitNo(row.Item("AcNo")))
                   End If
               Next
               ' Runs only after every added row has been numbered, so the insert sees the final
               ' LimitNumber values.
               Return UpdateDataTable(rs, True)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Returns one more than the highest LimitNumber stored for the account, or 1 when it has
       ''' none. For stored numbers 1, 2 and 5 the query yields 6; with no rows max() is null and
       ''' the IIf gives 1. Rows of every status and authorisation stage count, while unsaved new
       ''' rows do not. An aggregate query returns one row, so the fall-through returning the Short
       ''' default 0 is not reached in normal runs.
       ''' </summary>
       Public Function GetNextLimitNo(ByRef pAcno As Double) As Short
           Try
               Dim rs As DataTable
               rs = OpenDataTable("select max(LimitNumber)+ 1 as NewValue from Limit where acno=" & pAcno, "", True)
               If rs.Rows.Count > 0 Then
                   GetNextLimitNo = IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0))
                   Exit Function
               End If
               rs = Nothing
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetNextLimitNo", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Reports whether the account has staged security detail rows under a dummy node other than
       ''' iDummyNode. It returns True at the first row whose dummynode is not null and differs.
       ''' Rows with a null or equal node are skipped, and with no matching row the function ends on
       ''' its default False. For example, with iDummyNode 3 and rows tagged 3 and 5, the row tagged
       ''' 5 gives True.
       ''' </summary>
       Public Function foundInPool(ByVal dAcno As Double, ByVal iDummyNode As Short) As Boolean
           Try
               Dim sQuery As String
               Dim rs As DataTable
               Dim rowb As DataRow

               sQuery = "select acno,dummynode from securitydetailsentry where acno=" & dAcno
               rs = OpenDataTable(sQuery, TableName, True)
               If rs.Rows.Count > 0 Then
                   For Each rowb In rs.Rows
                       If Not IsDBNull(rowb.Item("dummynode")) Then
                           ' The trimmed column value is compared with the Short through the
                           ' late-bound conversion that Option Strict Off allows, so a stored text
                           ' node is compared by its numeric value.
                           If iDummyNode <> Trim(rowb.Item("dummynode")) Then
                               foundInPool = True
                               Exit Function
                           End If
                       End If
                   Next rowb
               End If
               rs = Nothing
           Catch ex As Exception
               Throw LANVOVEXError(ex, "foundInPool", gModuleName, True)
           End Try
       End Function
       ''' <summary>
       ''' Tells whether the account already has a limit with this limit nature and security nature
       ''' whose status is not 9, with a null status read as 0. Rows at every authorisation stage
       ''' count. A count of one or more gives True and zero gives False.
       ''' </summary>
       Public Function checkLimitSec_Nature(ByVal AcNo As Double, ByVal LimitNature As Short, ByVal SecNature As Short) As Boolean
           Try
               checkLimitSec_Nature = False
               Dim rs As DataTable
               Dim strQuery As String
               strQuery = "select count(*) from Limit where acno=" & AcNo & " and " & GetIsNullForSQL() & "(status,0)<>9 and nature=" & LimitNature & " and securitycode=" & SecNature
               rs = OpenDataTable(strQuery, TableName, True)
               If rs.Rows.Count > 0 Then
                   If rs.Rows(0).Item(0) > 0 Then
                       checkLimitSec_Nature = True
                       Exit Function
                   End If
               End If
               rs = Nothing
           Catch ex As Exception
               Throw LANVOVEXError(ex, "checkLimitSec_Nature", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Returns one summed figure for an account from Limitaccount: the amount by default,
       ''' drawing power for DrawingPower, or stock value for StockValue. Only rows not at status 9
       ''' that pass the enabled renewal filters count. A null sum over no rows comes back as 0. The
       ''' working date is ForDate when passed, otherwise the branch's working date.
       ''' </summary>
       Public Function GetLimitDetails(ByVal AcNo As Double, ByVal BranchID As Integer, _
       ByVal LimitOption As LimitAccessEnum, Optional ByVal ForDate As Object = Nothing) As Decimal
           Try
               Dim rs As DataTable
               Dim strQuery As String
               Dim AmtCol As String
               Dim WorkingDate As Object = DBNull.Value
               Dim objBankParam As dBankParameters
               Dim objBranch As dBranchMaster
               Dim blnChkRenewalDate As Boolean, blnChkStockRenewalDate As Boolean, iGraceDPLimit As Integer
               Dim objAccountType As dAccountType
               objBranch = New dBranchMaster
               AmtCol = "sum(amount)"
               If LimitOption = LimitAccessEnum.DrawingPower Then
                   AmtCol = "sum(drawingpower)"
               ElseIf LimitOption = LimitAccessEnum.StockValue Then
                   AmtCol = "sum(stockvalue)"
               End If
               ' When ForDate is omitted, the branch master supplies the date through its
               ' GetRecord with an explicit query. If the branch has no working date, WorkingDate
               ' stays DBNull; it is read only inside the renewal check blocks below.
               If IsNothing(ForDate) Then
                   strQuery = "select workingdate from branchmaster where code=" & BranchID
                   rs = objBranch.GetRecord(BranchID, strQuery)
                   If rs.Rows.Count > 0 Then
                       If Not IsDBNull(rs.Rows(0).Item("WorkingDate")) Then
                           WorkingDate = rs.Rows(0).Item("WorkingDate")
                       End If
                   End If
                   rs = Nothing
                   objBranch = Nothing
               Else
                   WorkingDate = ForDate
               End If

               'If the Properties are changed, the Renewal Date of the Limit's 
               'is used for Checking the Limit Amount

               Dim strLmtRDateChk As String = ""
               Dim strStkRDateChk As String = ""

               objBankParam = New dBankParameters
               ' Fills the two check flags and a grace value by reference; the grace value read
               ' here is replaced just below.
               objBankParam.GetDPChekingDetails(blnChkRenewalDate, blnChkStockRenewalDate, iGraceDPLimit)

               objAccountType = New dAccountType
               iGraceDPLimit = 0
               ' The grace period used is the one for the account's type, added in days to each
               ' renewal date before it is compared with the working date.
               iGraceDPLimit = objAccountType.GetLimitGracePeriodFromAcType(AcNo)

               ' With renewal checking on, a row counts only if renewaldate and docrenewaldate are
               ' both set and each, plus the grace days, is on or after the working date. For
               ' example, a renewal date on day 10 with 15 grace days runs to day 25: the row
               ' counts for a working date on day 20 and is left out on day 30. Oracle adds days
               ' with +, and SQL Server uses DATEADD.
               If blnChkRenewalDate Then
                   If DBType = DataBaseTypeEnum.Oracle Then
                       strLmtRDateChk = " and renewaldate is not null and renewaldate + " & iGraceDPLimit & " >='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' and docrenewaldate is not null " & _
                                        " and docrenewaldate + " & iGraceDPLimit & " >='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' "
                   Else
                       strLmtRDateChk = " and renewaldate is not null and DATEADD(day," & iGraceDPLimit & ",renewaldate) >='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                                        " and docrenewaldate is not null  and DATEADD(day," & iGraceDPLimit & ",docrenewaldate) >='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' "
                   End If
               End If

               ' The stock check is appended to the renewal check. A row with no stock renewal
               ' date passes it. Otherwise the stock renewal date plus the grace days must reach
               ' the working date, and todatint, with null read as 0, must be 0.
               If blnChkStockRenewalDate Then
                   If DBType = DataBaseTypeEnum.Oracle Then
                       strLmtRDateChk = strLmtRDateChk & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & iGraceDPLimit & ") >='" & GetDateStringForSQL(WorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                   Else
                       strLmtRDateChk = strLmtRDateChk & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & iGraceDPLimit & ",stockrenewaldate)>='" & GetDateStringForSQL(WorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                   End If
               End If
               ' The figures and filter columns come from Limitaccount, not Limit.
               strQuery = "select " & AmtCol & " from Limitaccount " & _
                           " where acno=" & AcNo & strLmtRDateChk & " and " & GetIsNullForSQL() & "(status,0)<>9"
               rs = OpenDataTable(strQuery, "Limitaccount", True)
               If rs.Rows.Count > 0 Then
                   ' A null sum becomes 0. A result with no rows would fall through and return the
                   ' Decimal default 0.
                   GetLimitDetails = IIf(IsDBNull(rs.Rows(0).Item(0)), 0, rs.Rows(0).Item(0))
                   Exit Function
               End If

               rs = Nothing
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetLimitDetails", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Builds one caret-separated string of limit totals and earliest dates for an account as of
       ''' the working date. Each value is prefixed with "^", so the string starts with a caret and
       ''' the first split part is empty. Eight values follow in query column order, then the
       ''' earliest unexpired insurance renewal date as the ninth. An empty string comes back when
       ''' no working date is known or the query returns no rows.
       ''' </summary>
       Public Function GetLimitDetailsList(ByVal AcNo As Double, ByVal BranchID As Integer, Optional ByRef ForDate As Object = Nothing) As String
           Try
               Dim rs As DataTable
               Dim StrList As String
               Dim strQuery As String
               Dim WorkingDate As Object = DBNull.Value
               Dim objBankParam As dBankParameters
               Dim objBranch As dBranchMaster
               Dim blnChkRenewalDate As Boolean, blnChkStockRenewalDate As Boolean, iGraceDPLimit As Integer
               Dim objAccountType As dAccountType
               Dim ctr As Integer
               StrList = ""

               objBranch = New dBranchMaster

               If IsNothing(ForDate) Then
                   strQuery = "select workingdate from branchmaster where code=" & BranchID
                   rs = objBranch.GetRecord(BranchID, strQuery)
                   If rs.Rows.Count > 0 Then
                       If Not IsDBNull(rs.Rows(0).Item("WorkingDate")) Then
                           WorkingDate = rs.Rows(0).Item("WorkingDate")
                       End If
                   End If
                   rs = Nothing
                   objBranch = Nothing
               Else
                   WorkingDate = ForDate
               End If
               ' Without a working date no date comparison can be built, so the method returns ""
               ' before any limit query runs.
               If IsDBNull(WorkingDate) Then
                   GetLimitDetailsList = ""
                   Exit Function
               End If
               Dim strLmtRDateChk As String = ""
               Dim strStkRDateChk As String = ""
               Dim strInsRDateChk As String = ""

               objBankParam = New dBankParameters
               objBankParam.GetDPChekingDetails(blnChkRenewalDate, blnChkStockRenewalDate, iGraceDPLimit)

               objAccountType = New dAccountType
               iGraceDPLimit = 0
               iGraceDPLimit = objAccountType.GetLimitGracePeriodFromAcType(AcNo)
               ' Applies the same renewal and stock filters as GetLimitDetails, here to Limit rows
               ' that are also required to have authorised=0.
               If blnChkRenewalDate Then

                   If DBType = DataBaseTypeEnum.Oracle Then
                       strLmtRDateChk = " and renewaldate is not null and renewaldate + " & iGraceDPLimit & " > ='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' and docrenewaldate is not null" & _
                                        " and docrenewaldate + " & iGraceDPLimit & " >='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' "
                   Else
                       strLmtRDateChk = " and renewaldate is not null and DATEADD(day," & iGraceDPLimit & ",renewaldate) > ='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "'" & _
                                        " and docrenewaldate is not null and DATEADD(day," & iGraceDPLimit & ",docrenewaldate) >='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' "
                   End If
               End If

               If blnChkStockRenewalDate Then
                   If DBType = DataBaseTypeEnum.Oracle Then
                       strLmtRDateChk = strLmtRDateChk & " AND (stockrenewaldate IS NULL or ((stockrenewaldate + " & iGraceDPLimit & ") >='" & GetDateStringForSQL(WorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                   Else
                       strLmtRDateChk = strLmtRDateChk & " AND (stockrenewaldate IS NULL or (DATEADD(DAY," & iGraceDPLimit & ",stockrenewaldate)>='" & GetDateStringForSQL(WorkingDate, False) & "' and " & GetIsNullForSQL() & "(todatint,0)=0)) "
                   End If
               End If

               ' The columns are, in order: total amount, drawing power less frozen amounts, total
               ' stock value, insurance cover, and the earliest limit renewal, document renewal,
               ' sanction and stock renewal dates. Drawing power is reduced by frozenlimit rows
               ' with authorised=1 and status other than 9 whose frozenfrom to frozenupto range
               ' contains the working date. For example, drawing power 500000 with one such freeze
               ' of 100000 gives totdp 400000. This text is kept for every database type except
               ' Oracle.
               strQuery = "select sum(amount) as totlmt," & _
                          "isnull(sum(drawingpower),0)-isnull((select isnull(sum(frozenamount),0) from frozenlimit f where f.acno=" & AcNo & _
                          " and '" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' between f.frozenfrom and f.frozenupto and f.authorised=1 and IsNull(f.status,0)<>9),0) as totdp," & _
                          " sum(stockvalue) as totstock, insamt=(select isnull(sum(insuranceamount),0) from insurancemaster i where acno=" & _
                           AcNo & " and IsNull(i.status,0)<>9 and i.renewaldate is not null and i.renewaldate>=" & _
                             "'" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "'" & ")," & _
                             "min(renewaldate) as lmtrendt, min(docrenewaldate) as docrendt, min(sanctiondate) as lmtsancdt,min(stockrenewaldate) as stkrendt " & _
                             "from Limit l where acno=" & AcNo & strLmtRDateChk & " and IsNull(status,0)<>9 and l.authorised=0"
               ' Each scalar subquery is wrapped in max() so that it sits inside an aggregate like
               ' the other columns of this ungrouped query. nvl stands in for isnull, and the
               ' total amount is also turned to 0 when null. The insurance column carries no
               ' alias; values are read by position below.
               If DBType = DataBaseTypeEnum.Oracle Then
                   strQuery = "select nvl(sum(amount),0) as totlmt," & _
                               "nvl(sum(drawingpower),0)-nvl(max((select nvl(sum(frozenamount),0) from frozenlimit f where f.acno=" & AcNo & _
                               " and '" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "'  between f.frozenfrom and f.frozenupto and f.authorised=1 and nvl(f.status,0)<>9)),0) as totdp," & _
                               " sum(stockvalue) as totstock," & _
                               " nvl(max((select nvl(sum(insuranceamount),0) from insurancemaster i where" & _
                               " acno=" & AcNo & " and nvl(i.status,0)<>9 and i.renewaldate is not null and" & _
                               " i.renewaldate>='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "')),0)," & _
                               "min(renewaldate) as lmtrendt," & _
                               " min(docrenewaldate) as docrendt," & _
                               " min(sanctiondate) as lmtsancdt,min(stockrenewaldate) as stkrendt" & _
                               " from " & TableName & " l" & _
                               " where acno=" & AcNo & strLmtRDateChk & " and nvl(status,0)<>9 and l.authorised=0"
               End If
               rs = OpenDataTable(strQuery, TableName, True)
               If rs.Rows.Count <= 0 Then
                   GetLimitDetailsList = ""
                   Exit Function
               End If

               ' Appends every column of the single result row in query order, so callers must
               ' read the parts by position.
               If rs.Rows.Count > 0 Then
                   For ctr = 0 To rs.Columns.Count - 1
                       StrList = StrList & "^" & rs.Rows(0).Item(ctr)
                   Next
               End If

               ' Finds the earliest renewal date among the account's insurance policies that are
               ' not at status 9 and renew on or after the working date.
               strQuery = "select min(renewaldate) as insrendt from insurancemaster where acno=" & AcNo & _
                       " and renewaldate is not null and renewaldate>='" & CDate(WorkingDate).ToString(SQLDATEFORMAT(False)) & "' and " & GetIsNullForSQL() & "(status,0)<>9"

               rs = OpenDataTable(strQuery, TableName, True)
               If rs.Rows.Count > 0 Then
                   If Not IsDBNull(rs.Rows(0).Item(0)) Then
                       StrList = StrList & "^" & rs.Rows(0).Item(0)
                   Else
                       StrList = StrList & "^"
                   End If
               Else
                   StrList = StrList & "^"
               End If
               GetLimitDetailsList = StrList
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetLimitDetailsList", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Completes one authorisation stage of a limit. A row waiting at authorised=1 (LimitPass)
       ''' or 2 (LimitVerification) is set to 0 and stamped with the supervisor. When the limit is
       ''' not against a security line, the same stage is passed for this limit's security details
       ''' and insurance, and a False from either makes Pass return False. The branch code must also
       ''' match, so a limit of another branch is not changed.
       ''' </summary>
       Public Function Pass(ByRef AuthoId As AuthoIDEnum, ByVal iBranchId As Integer, _
       ByVal AcNo As Double, ByVal iLmtNo As Short, ByVal iSpr As Integer) As Boolean
           Try
               Dim strUpdate As String
               Dim iRes As Integer
               Dim rs As DataTable
               Dim objPool As dSecurityDetails
               Dim objInsurance As dInsuranceMaster
               Dim bSecLine As Boolean
               objPool = New dSecurityDetails
               objInsurance = New dInsuranceMaster
               ' againstsecurityline is read before the update. With no matching row, bSecLine
               ' stays False and the security and insurance calls still run.
               rs = GetRecord(AcNo, iLmtNo)
               bSecLine = False
               If rs.Rows.Count > 0 Then
                   If rs.Rows(0).Item("againstsecurityline") = 1 Then
                       bSecLine = True
                   End If
               End If
               rs = Nothing
               strUpdate = "update Limit set authorised=0,supervisor=" & iSpr & _
                           " where branchcode=" & iBranchId & " and acno=" & AcNo & " and limitnumber=" & iLmtNo
               ' The authorised filter lets the update touch only a row at the expected stage. A
               ' row already at 0, or at the other stage, is left unchanged without an error here.
               Select Case AuthoId
                   Case AuthoIDEnum.LimitPass
                       strUpdate = strUpdate & " and authorised=1"
                   Case AuthoIDEnum.LimitVerification
                       strUpdate = strUpdate & " and authorised=2"
               End Select
               iRes = ExecuteQuery(strUpdate, True, 180)

               If bSecLine = False Then
                   ' The limit row is already updated when these calls run. They are checked in
                   ' order, so the insurance call is skipped when the security call returns False.
                   If objPool.Pass(AuthoId, iBranchId, AcNo, 0, iLmtNo, iSpr, Nothing) = False Then
                       Pass = False
                       Exit Function
                   End If
                   If objInsurance.Pass(AuthoId, iBranchId, AcNo, 0, iLmtNo, iSpr, Nothing) = False Then
                       Pass = False
                       Exit Function
                   End If
               End If
               Pass = True
               Exit Function

           Catch ex As Exception
               Throw LANVOVEXError(ex, "Pass", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Rejects a limit at one authorisation stage. At the LimitPass stage the row gets
       ''' authorised 0 and status 9, which drops it from the queries in this class that exclude
       ''' status 9. At the LimitVerification stage only authorised and supervisor are set. Security
       ''' details and insurance are rejected the same way unless the limit is against a security
       ''' line.
       ''' </summary>
       Public Function Reject(ByRef AuthoId As AuthoIDEnum, ByVal iBranchId As Integer, _
               ByVal AcNo As Double, ByVal iLmtNo As Short, ByVal iSpr As Integer) As Boolean
           Try
               Dim strUpdate As String
               Dim iRes As Integer
               Dim rs As DataTable
               Dim objPool As dSecurityDetails
               Dim objInsurance As dInsuranceMaster
               Dim bSecLine As Boolean
               objPool = New dSecurityDetails
               objInsurance = New dInsuranceMaster
               strUpdate = ""
               rs = GetRecord(AcNo, iLmtNo)
               bSecLine = False
               If rs.Rows.Count > 0 Then
                   If rs.Rows(0).Item("againstsecurityline") = 1 Then
                       bSecLine = True
                   End If
               End If
               rs = Nothing

               If AuthoId = AuthoIDEnum.LimitPass Then
                   strUpdate = "update Limit set authorised=0,supervisor=" & iSpr _
                           & ",status=9"
               ElseIf AuthoId = AuthoIDEnum.LimitVerification Then
                   strUpdate = "update Limit set authorised=0,supervisor=" & iSpr
               End If
               strUpdate = strUpdate & " where branchcode=" & iBranchId & " and acno=" & AcNo & " and limitnumber=" & iLmtNo
               Select Case AuthoId
                   Case AuthoIDEnum.LimitPass
                       strUpdate = strUpdate & " and authorised=1"
                   Case AuthoIDEnum.LimitVerification
                       strUpdate = strUpdate & " and authorised=2"
               End Select
               iRes = ExecuteQuery(strUpdate, True, 180)

               If bSecLine = False Then
                   ' Unlike the Pass calls, these take no 0 argument before the limit number.
                   If objPool.Reject(AuthoId, iBranchId, AcNo, iLmtNo, iSpr, Nothing) = False Then
                       Reject = False
                       Exit Function
                   End If
                   If objInsurance.Reject(AuthoId, iBranchId, AcNo, iLmtNo, iSpr, Nothing) = False Then
                       Reject = False
                       Exit Function
                   End If
               End If
               Reject = True
               Exit Function
           Catch ex As Exception
               Throw LANVOVEXError(ex, "Reject", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Deletes the staged security, insurance master and insurance slab entry rows of one dummy
       ''' node for an account, then returns True; a failing delete is rethrown. The effect is the
       ''' same as InitialisePool.
       ''' </summary>
       Public Function DeleteFromDummyTables(ByVal dblAcNo As Double, ByVal iDmyNode As Short) As Boolean
           Try
               Dim sQuery As String
               Dim iRes As Integer
               sQuery = "delete from securitydetailsentry where acno=" & dblAcNo & " and dummynode=" & iDmyNode
               iRes = ExecuteQuery(sQuery, True, 180)
               sQuery = "delete from insurancemasterentry where acno=" & dblAcNo & " and dummynode=" & iDmyNode
               iRes = ExecuteQuery(sQuery, True, 180)
               sQuery = "delete from insuranceslabdtlentry where acno=" & dblAcNo & " and dummynode=" & iDmyNode
               iRes = ExecuteQuery(sQuery, True, 180)

               DeleteFromDummyTables = True
           Catch ex As Exception
               Throw LANVOVEXError(ex, "DeleteFromDummtTables", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Counts a branch's limits still waiting at one stage: authorised=1 for LimitPass and 2 for
       ''' LimitVerification, excluding status 9. Because of the inner joins, only limits whose
       ''' operator is found in users, and whose account is in accounts with processover=1, are
       ''' counted. A count of zero falls through to the Integer default, so the result is 0 then
       ''' too.
       ''' </summary>
       Public Function GetUnAuthorisedListForDayEnd(ByVal lgBranchId As Integer, ByVal iAuthoLmt As AuthoIDEnum) As Integer
           Try
               Dim rs As DataTable
               Dim strQuery As String
               strQuery = ""
               If iAuthoLmt = AuthoIDEnum.LimitPass Then
                   strQuery = "select count(*) from Limit l,users u,accounts a where l.authorised=1 and l.branchcode=" & lgBranchId & _
                               " and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.operator=u.code and a.acno=l.acno and a.processover=1"
               ElseIf iAuthoLmt = AuthoIDEnum.LimitVerification Then
                   strQuery = "select count(*) from Limit l,users u,accounts a where l.authorised=2 and l.branchcode=" & lgBranchId & _
                              " and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.operator=u.code and a.acno=l.acno and a.processover=1"
               End If
               rs = OpenDataTable(strQuery, TableName, True)
               If rs.Rows.Count > 0 Then
                   If Not IsDBNull(rs.Rows(0).Item(0)) Then
                       If rs.Rows(0).Item(0) > 0 Then
                           GetUnAuthorisedListForDayEnd = rs.Rows(0).Item(0)
                           Exit Function
                       End If
                   End If
               End If
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetUnAuthorisedListForDayEnd", gModuleName, True)
           End Try
       End Function
       ''' <summary>
       ''' Lists an account's limits that have authorised=0, are not at status 9 and pass the same
       ''' renewal and stock filters as GetLimitDetails. Each row carries its limit nature and
       ''' security nature descriptions, and the list is ordered by limit number. vWorkingdate goes
       ''' through CDate only when a renewal check is on. Both descriptions are selected as descr
       ''' without aliases, so callers read them by position.
       ''' </summary>
       Public Function GetListForQuery(ByVal dAcno As Double, ByVal vWorkingdate As Object) As DataTable
           Try
               Dim rs As DataTable
               Dim strQuery As String
               Dim strDateChecking As String, strDateChecking2 As String
               strQuery = ""
               strDateChecking = ""
               strDateChecking2 = ""
               Dim blnChkRenewalDate As Boolean, blnChkStockRenewalDate As Boolean, iGraceDPLimit As Integer
               Dim objAccountType As dAccountType
               Dim objBankParam As dBankParameters
               objBankParam = New dBankParameters
               objBankParam.GetDPChekingDetails(blnChkRenewalDate, blnChkStockRenewalDate, iGraceDPLimit)

               objAccountType = New dAccountType
               iGraceDPLimit = 0
               iGraceDPLimit = objAccountType.GetLimitGracePeriodFromAcType(dAcno)

               If blnChkRenewalDate Then
                   If DBType = DataBaseTypeEnum.Oracle Then
                       strDateChecking = " and l.renewaldate + " & iGraceDPLimit & " >='" & CDate(vWorkingdate).ToString(SQLDATEFORMAT(False)) & "' and l.docrenewaldate + " & iGraceDPLimit & " >='" & CDate(vWorkingdate).ToString(SQLDATEFORMAT(False)) & "' and l.renewaldate is not null and l.docrenewaldate is not null "
                   Else
                       strDateChecking = " and DATEADD(day," & iGraceDPLimit & ",l.renewaldate) >='" & CDate(vWorkingdate).ToString(SQLDATEFORMAT(False)) & "' and DATEADD(day," & iGraceDPLimit & ",l.docrenewaldate) >='" & CDate(vWorkingdate).ToString(SQLDATEFORMAT(False)) & "' and l.renewaldate is not null and l.docrenewaldate is not null "
                   End If
               End If
               If blnChkStockRenewalDate Then
                   If DBType = DataBaseTypeEnum.Oracle Then
                       strDateChecking = strDateChecking & " AND (l.stockrenewaldate IS NULL or ((l.stockrenewaldate + " & iGraceDPLimit & ") >='" & GetDateStringForSQL(vWorkingdate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                   Else
                       strDateChecking = strDateChecking & " AND (l.stockrenewaldate IS NULL or (DATEADD(DAY," & iGraceDPLimit & ",l.stockrenewaldate)>='" & GetDateStringForSQL(vWorkingdate, False) & "' and " & GetIsNullForSQL() & "(l.todatint,0)=0)) "
                   End If
               End If
               ' Any database type other than SQL Server or Oracle leaves the query text empty.
               If DBType = DataBaseTypeEnum.SQLSERVER Then

                   ' Outer joins keep limits that have no matching nature row, with null
                   ' descriptions.
                   strQuery = "select l.limitnumber,ln.descr,sn.descr,l.sanctiondate,l.amount,l.stockvalue,l.margin,l.drawingpower from " & _
                               "securitynature sn  right outer join Limit l on l.securitycode= sn.code left outer join limitnature ln on " & _
                               "l.nature= ln.code where  l.acno=" & dAcno & "  and l.authorised=0 " & strDateChecking & " and IsNull(l.status,0)<>9 and l.authorised=0 order by l.limitnumber"

               ElseIf DBType = DataBaseTypeEnum.Oracle Then

                   strQuery = "select l.limitnumber,ln.descr,sn.descr,l.sanctiondate,l.amount,l.stockvalue,l.margin,l.drawingpower from " & _
                               "Limit l,limitnature ln,securitynature sn where l.nature= ln.code (+) and l.securitycode= sn.code (+) and l.acno=" & dAcno & " and l.authorised=0 " & strDateChecking & " and nvl(l.status,0)<>9 and l.authorised=0 order by l.limitnumber"
               End If
               rs = OpenDataTable(strQuery, TableName, True)
               Return rs
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetListForQuery", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Lists an account's limits with the account name, security code and description, stock
       ''' value, and inspection frequency and dates, ordered by limit number. Both the account and
       ''' the limit must have authorised=0 and a status other than 9. The plain joins drop limits
       ''' whose security code has no security nature row, unlike the outer joins in GetList.
       ''' </summary>
       Public Function GetListForInspectionTrn(ByVal dblAcNo As Double) As DataTable
           Try
               Dim rs As DataTable
               Dim sQuery As String
               sQuery = "Select L.Acno,A.Name,L.LimitNumber,L.SecurityCode,Sn.Descr, L.StockValue," & _
                         "L.InspFreq,L.InspDate,L.InspRenewalDate From " & _
                         "Accounts A,Limit L,SecurityNature Sn Where A.acno = L.acno And A.Acno = " & _
                         dblAcNo & " And L.SecurityCode = Sn.Code And L.Authorised=0 And " & GetIsNullForSQL() & "(L.Status,0)<>9 And " & GetIsNullForSQL() & "(A.Status,0)<>9 And A.Authorised=0 Order By L.LimitNumber"
               rs = OpenDataTable(sQuery, TableName, True)
               Return rs
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetListForInspectionTrn", gModuleName, True)
           End Try
       End Function
       ''' <summary>
       ''' Returns each distinct security code, with its description, among the account's limits not
       ''' marked as charges-registered (ischargesreg 0 or null). No status or authorisation filter
       ''' applies, so status-9 limits and limits awaiting authorisation are included.
       ''' </summary>
       Public Function GetDistSecurityLstForChgReg(ByVal dblAcNo As Double) As DataTable
           Try
               Dim rs As DataTable
               Dim sQuery As String
               sQuery = "select distinct(c.securitycode),sn.descr from Limit c,securitynature sn Where c.acno = " & dblAcNo & " And (c.ischargesreg = 0 Or c.ischargesreg Is Null) and sn.code=c.securitycode"
               rs = OpenDataTable(sQuery, TableName, True)
               Return rs
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetDistSecurityLstForChgReg", gModuleName, True)
           End Try
       End Function

       ''' <summary>
       ''' Lists an account's limits for one security code with their charge registration fields.
       ''' intChgReg 0 selects unregistered rows, counting null as unregistered; 1 selects
       ''' registered rows; any other value applies no registration filter.
       ''' </summary>
       Public Function GetListToUpdateSecChgReg(ByVal dblAcNo As Double, ByVal intSecCode As Short, ByVal intChgReg As Short) As DataTable
           Try
               Dim rs As DataTable
               Dim sQuery As String
               sQuery = "select limitnumber,ischargesreg,registrationdate,receiptref,authoritynature from Limit where acno=" & dblAcNo & " and securitycode=" & intSecCode
               If intChgReg = 0 Then
                   sQuery = sQuery & " and (ischargesreg=0 or ischargesreg is null)"
               ElseIf intChgReg = 1 Then
                   sQuery = sQuery & " and ischargesreg=1"
               End If
               rs = OpenDataTable(sQuery, TableName, True)
               Return rs
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetListToUpdateSecChgReg", gModuleName, True)
           End Try
       End Function
       ''' <summary>
       ''' Lists an account's limits that have authorised=0 and are not at status 9, ordered by
       ''' limit number. When renewal checking is on, only limits with both renewal dates set are
       ''' kept. Unlike GetListForQuery, no working date or grace comparison is made, so a limit
       ''' whose dates have passed still appears while both are set.
       ''' </summary>
       Public Function GetRsForAcClosing(ByRef pdblAcNo As Double) As DataTable
           Try
               Dim rs As DataTable
               Dim strQuery As String
               Dim strDateChecking As String, strDateChecking2 As String, strStockDateChk As String
               strDateChecking = ""
               strDateChecking2 = ""
               strStockDateChk = ""
               Dim blnChkRenewalDate As Boolean, blnChkStockRenewalDate As Boolean, iGraceDPLimit As Integer
               Dim objBankParam As dBankParameters
               objBankParam = New dBankParameters
               objBankParam.GetDPChekingDetails(blnChkRenewalDate, blnChkStockRenewalDate, iGraceDPLimit)
               If blnChkRenewalDate Then
                   strDateChecking = " and l.renewaldate is not null and l.docrenewaldate is not null "
               End If
               strQuery = "select l.limitnumber,l.status, l.sanctiondate,l.amount,l.stockvalue," & _
                           "l.margin,l.drawingpower from Limit l  where  " & _
                           " l.acno=" & pdblAcNo & "  and l.authorised=0" & strDateChecking & " and " & GetIsNullForSQL() & "(l.status,0)<>9 and l.authorised=0 order by l.limitnumber"

               rs = OpenDataTable(strQuery, TableName, True)
               Return rs
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetRsForAcClosing", gModuleName, True)
           End Try
       End Function
   End Class
