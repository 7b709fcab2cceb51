' Holds settings for an ALM report (a master number, a name, a title and the last status message)
' and lists outstanding bills that are flagged as purchased or discounted. GetALMAcTypeWise reads
' them from the occ and obc tables, joined to billscontrol on type code. It builds SQL text for
' the current DBType, can filter by branch, and loads the rows through OpenDataTable. It sets
' strErr when nothing is found and wraps failures with LANVOVEXError.
Imports System.Globalization
Imports Solroza.Banking.CBS.Enums

Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with the method name when wrapping exceptions.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dALM"
    ''' <summary>
    ''' Table name passed to OpenDataTable for the DataTable that GetALMAcTypeWise fills.
    ''' </summary>
    Protected Const TableName As String = "ALM"
    Private strError As String
    Private lngALMRepMasterNo As Integer
    Private strALMRepName As String
    Private strALMRepTitle As String


    ''' <summary>
    ''' GetALMAcTypeWise clears this on each successful query and sets it to "No Record Found" when
    ''' the result is empty.
    ''' </summary>
    Public Property strErr() As String
        Get
            Return strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property

    Public Property ALMRepMasterNo() As Integer
        Get
            Return lngALMRepMasterNo
        End Get
        Set(ByVal Value As Integer)
            lngALMRepMasterNo = Value
        End Set
    End Property

    Public Property ALMRepName() As String
        Get
            Return strALMRepName
        End Get
        Set(ByVal Value As String)
            strALMRepName = Value
        End Set
    End Property

    Public Property ALMRepTitle() As String
        Get
            Return strALMRepTitle
        End Get
        Set(ByVal Value As String)
            strALMRepTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' The SQL is a UNION ALL of two halves: occ bills not received, not realised and purchased,
    ''' then obc bills not received, not realised, purchased and discounted. Both halves return
    ''' charcode, type, o_number, year, amount, purdiscamt, duedate and interestrate, sorted by type
    ''' and then bill number.
    ''' </summary>
    Public Function GetALMAcTypeWise(Optional ByVal mBranchCode = Nothing) As DataTable
        Try
            Dim dt As New DataTable
            Dim strSQL As String = ""
            ' Only the Oracle half uses decode. For obc, PurDiscAmt is PurchaseAmount when
            ' ispurchased = 1, otherwise discountamount when isdiscounted = 1, otherwise 0. A row
            ' with ispurchased = 1 therefore reports its purchase amount.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                strSQL = " select b.callingcode as charcode" & _
                         ",a.type as type,a.occno as o_number, a.year,occamount as amount, a.purchaseamount as purdiscamt, a.purchasedate+a.days as duedate,a.rate as interestrate " & _
                         " from occ a, billscontrol b " & _
                         "Where a.Type = b.Code And a.Received = 0  " & _
                         "And a.realised = 0 And ispurchased <> 0 " & _
                         " Union All " & _
                         " select b.CallingCode as CharCode,a.Type as type,a.obcno as o_Number, a.Year, a.BillAmount as Amount, decode(a.ispurchased ,1 , a.PurchaseAmount, decode(a.isdiscounted ,1 ,a.discountamount ,0) ) as PurDiscAmt , " & _
                         " a.DueDate As DueDate, a.InterestRate As InterestRate" & _
                         " from obc a,billsControl b " & _
                         " Where a.Type = b.Code And a.isReceived = 0" & _
                         " And a.isRealised = 0 And a.ispurchased <> 0" & _
                         " and a.isdiscounted <> 0 "
                ' The branch filter is appended after the obc WHERE clause, so it limits only the
                ' obc half; the occ half is already closed by Union All. For example, a branch
                ' code of 7 adds " and a.branchcode =7".
                If Not IsNothing(mBranchCode) Then
                    strSQL = strSQL & " and a.branchcode =" & BranchCodeLiteral(mBranchCode)
                End If
                strSQL = strSQL & " order by type,o_Number"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                ' This SQL Server text differs from the Oracle one only in using CASE for
                ' PurDiscAmt and a.type in ORDER BY. The occ due date is still purchasedate plus
                ' days.
                strSQL = " select b.callingcode as charcode," & _
                        "a.type,a.occno as o_number,a.year,occamount as amount, " & _
                        " a.purchaseamount as purdiscamt,a.purchasedate+a.days as duedate, " & _
                        " a.rate as interestrate from occ a, billscontrol b " & _
                        " Where a.Type = b.Code And a.Received = 0" & _
                        " And a.realised = 0 And ispurchased <> 0 " & _
                        " Union All " & _
                        " select b.CallingCode as CharCode,a.Type,a.obcno as o_Number,a.Year, a.BillAmount as Amount, " & _
                        " PurDiscAmt = case when a.ispurchased = 1 then a.PurchaseAmount " & _
                        " when a.isdiscounted = 1 then a.discountamount else 0 end, " & _
                        " a.DueDate As DueDate, a.InterestRate As InterestRate " & _
                        " from obc a,billsControl b " & _
                        " Where a.Type = b.Code And a.isReceived = 0 And a.isRealised = 0 And a.ispurchased <> 0 " & _
                        " and a.isdiscounted <> 0 "
                If Not IsNothing(mBranchCode) Then
                    strSQL = strSQL & " and a.branchcode =" & BranchCodeLiteral(mBranchCode)
                End If
                strSQL = strSQL & " order by a.type,o_Number"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strSQL = " select b.callingcode as charcode," & _
                       "a.type,a.occno as o_number,a.year,occamount as amount, " & _
                       " a.purchaseamount as purdiscamt,a.purchasedate+a.days as duedate, " & _
                       " a.rate as interestrate from occ a, billscontrol b " & _
                       " Where a.Type = b.Code And a.Received = 0" & _
                       " And a.realised = 0 And ispurchased <> 0 " & _
                       " Union All " & _
                       " select b.CallingCode as CharCode,a.Type,a.obcno as o_Number,a.Year, a.BillAmount as Amount, " & _
                       " PurDiscAmt = case when a.ispurchased = 1 then a.PurchaseAmount " & _
                       " when a.isdiscounted = 1 then a.discountamount else 0 end, " & _
                       " a.DueDate As DueDate, a.InterestRate As InterestRate " & _
                       " from obc a,billsControl b " & _
                       " Where a.Type = b.Code And a.isReceived = 0 And a.isRealised = 0 And a.ispurchased <> 0 " & _
                       " and a.isdiscounted <> 0 "
                If Not IsNothing(mBranchCode) Then
                    strSQL = strSQL & " and a.branchcode =" & BranchCodeLiteral(mBranchCode)
                End If
                strSQL = strSQL & " order by a.type,o_Number"
            End If
            dt = OpenDataTable(strSQL, dt, TableName, True)
            ' Clearing the message first keeps an earlier "No Record Found" from surviving a query
            ' that does return rows.
            strError = ""
            ' Because of the explicit Return dt below, a caller still gets the empty table and
            ' must check strErr or Rows.Count.
            If dt.Rows.Count <= 0 Then
                strError = "No Record Found"
                GetALMAcTypeWise = Nothing
            End If
            Return dt
        Catch ex As Exception
            ' Any failure, including a branch code that cannot be converted, is rethrown wrapped
            ' with this method's name and gModuleName.
            Throw LANVOVEXError(ex, "GetALMAcTypeWise", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Turns the branch code into invariant-culture decimal text so that it can be spliced into the
    ''' SQL as a number. Input such as "12" gives "12", and text that is not numeric makes Convert
    ''' throw. Callers pass it only after checking for Nothing.
    ''' </summary>
    Private Shared Function BranchCodeLiteral(ByVal branchCode As Object) As String
        Return Convert.ToDecimal(branchCode, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Dim at class level makes these arrays Private, and bounds of 12 give each array 13 slots,
    ''' indexes 0 to 12.
    ''' </summary>
    Dim ArrRow(12), ArrPeriod(12), ArrCol(12) As Object, RowCondition(12) As String
    Dim ColCondition(12), ColConditionOvd(12), RowHead(12), ColHead(12) As String
End Class
