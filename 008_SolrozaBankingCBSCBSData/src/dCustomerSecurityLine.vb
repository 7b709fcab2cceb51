' Data access for the CustomerSecurityLine table: it reads a customer's security lines, numbers
' newly added rows before saving, and applies pass or reject decisions to pending changes. Each
' query is built by joining key values into SQL text and is run through the inherited
' OpenDataTable, UpdateDataTable or ExecuteQuery helpers. Every method hands any exception to
' basGen.LANVOVEXError and throws what that returns. Pass and Reject first update this table, then
' call the same-named method on dSecurityDetails and dInsuranceMaster. Reject also lowers the
' security nature's UsedAmount by the line's security value.
Imports Solroza.Banking.CBS.Enums

Public Class dCustomerSecurityLine
    Inherits DataCommon

    ''' <summary>
    ''' Passed to basGen.LANVOVEXError with the method name, so a wrapped exception records which
    ''' class raised it.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerSecurityLine"
    ''' <summary>
    ''' Used for the default select and as the table name passed to OpenDataTable.
    ''' </summary>
    Protected Const TableName As String = "CustomerSecurityLine"

    '-----------------------------------------------------------------------------
    '   The Function returns a row of data from the database table based on the
    '       key
    '   Parameters :
    '   Returns   :
    '------------------------------------------------------------------------------
    Public Function GetRecord(ByVal lgCustNo As Integer, ByVal lgCustSecNo As Integer, Optional ByRef sQuery As String = "", Optional ByVal dt As System.Data.DataTable = Nothing) As DataTable
        Dim sSelect As String
        Try
            If sQuery.Trim = "" Then
                sSelect = dbHelper.GetSelectQuery(TableName) & " where custno=" & lgCustNo & " and securitycrlineno=" & lgCustSecNo

            Else
                sSelect = sQuery
            End If
            Return OpenDataTable(sSelect, dt, TableName)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    '------------------------------------------------------------------------------
    '   Parameters :
    '   Returns   :Success / Failure
    '------------------------------------------------------------------------------
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        ' Zero means the next line number has not been fetched yet.
        Dim ithNext As Integer
        Dim ithRow As DataRow
        Try
            '1. Get the next number using the lookup
            ithNext = 0
            '2. Loop the rows and update the security line number with the next one 
            '   immediately after insert the row updates - But careful with the 
            '   eventuality of updates coming with added rows
            For Each ithRow In dt.Rows
                ' Only Added rows are numbered; modified or deleted rows keep their stored
                ' numbers. The database is asked once, using the first added row's CustNo, and
                ' later added rows continue from there. If the stored maximum is 4, three added
                ' rows get 5, 6 and 7, whatever CustNo the later rows hold.
                If ithRow.RowState = DataRowState.Added Then
                    If ithNext = 0 Then ithNext = GetNextSecCrLineNo(CInt(ithRow("CustNo")))
                    ithRow("SecurityCrLineNo") = ithNext
                    ithNext += 1
                End If
            Next
            '3. Save the data
            Return UpdateDataTable(dt)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetNextSecCrLineNo(ByVal lgCustNo As Integer) As Integer
        Dim dt As New DataTable
        Try
            ' The database computes max+1 for the customer. With no lines yet, MAX is NULL, so
            ' NewValue comes back null.
            dt = OpenDataTable("select max(SecurityCrLineNo)+ 1 as NewValue from customersecurityline  where Custno=" & lgCustNo, dt, TableName)
            If dt.Rows.Count <> 0 Then
                ' A null NewValue means a first line, which gets 1. IIf evaluates both branches,
                ' and the Object result is converted to Integer on return.
                Return IIf(dt.Rows(0).IsNull(0), 1, dt.Rows(0)(0))
            End If
            ' Reached only when no row came back; the function then returns Integer's default of
            ' 0.
            dt = Nothing

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetNextSecCrLineNo", gModuleName)
        End Try
    End Function
    Public Function GetListByCustNo(ByVal lngCustNo As Integer) As DataTable
        Try
            ' Only custno is selected, one row per security line, so callers can use the row count
            ' as a line count.
            Dim sSelect As String = "select custno from customersecurityline where custno=" & lngCustNo
            Return OpenDataTable(sSelect, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListByCustNo", gModuleName)
        End Try

    End Function
    ''' <summary>
    ''' Returns True when the customer has at least one securitydetailsentry row whose dummynode is
    ''' not null and differs from iDummyNode. With nodes 3 and 5 and iDummyNode 3, the 5 makes it
    ''' True. With no rows, or only null or matching nodes, it returns False.
    ''' </summary>
    Public Function foundInPool(ByVal lngCustNo As Integer, ByVal iDummyNode As Short) As Boolean
        Dim dt As New DataTable
        Dim ft As Boolean
        Dim CrSQL As String
        Dim rwDummy As DataRow
        Try
            ft = False
            CrSQL = "select custno,dummynode from securitydetailsentry where custno=" & lngCustNo
            dt = OpenDataTable(CrSQL, dt, TableName)
            '---------------------------------------------------------

            For Each rwDummy In dt.Rows
                If Not IsDBNull(rwDummy.Item("dummynode")) Then
                    ' The trimmed column value is converted to a number for comparison with the
                    ' Short.
                    If iDummyNode <> Trim(rwDummy.Item("dummynode")) Then
                        ft = True
                    End If
                End If
            Next rwDummy
            '---------------------------------------------------------
            dt = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FoundInPool", gModuleName)
        End Try
        Return ft
    End Function
    ''' <summary>
    ''' Removes the customer's rows for one dummy node from three entry tables, in order. An
    ''' exception in one delete stops the later deletes and is thrown rather than returned as False.
    ''' </summary>
    Public Function DeleteFromDummyTables(ByVal lngCustNo As Integer, ByVal iDmyNode As Integer) As Boolean
        Dim CrSQL As String
        Try
            DeleteFromDummyTables = False
            '---------------------------------------------------------
            CrSQL = "delete from securitydetailsentry where " & _
                    " custno=" & lngCustNo & " and dummynode=" & iDmyNode
            ExecuteQuery(CrSQL, True)
            CrSQL = "delete from insurancemasterentry where " & _
                     " custno=" & lngCustNo & " and dummynode=" & iDmyNode
            ExecuteQuery(CrSQL, True)
            CrSQL = "delete from insuranceslabdtlentry where " & _
                     " custno=" & lngCustNo & " and dummynode=" & iDmyNode
            ExecuteQuery(CrSQL, True)
            '---------------------------------------------------------
            DeleteFromDummyTables = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "DeleteFromDummyTables", gModuleName)
        End Try
    End Function
    Public Function GetListForModify(ByVal lngCustNo As Integer) As DataTable
        Try
            ' Lists the customer's lines with authorised=0, ordered by line number, with the
            ' customer name and the security nature description. The inner joins drop any line
            ' without a matching customer or nature row.
            Dim sSelect As String = "select cs.custno,c.name,cs.securitycrlineno, " & _
                                " cs.securitycode,sn.descr,cs.securityvalue,cs.margin, " & _
                                " cs.drawingpower,cs.renewaldate,cs.usedamount " & _
                                " from customersecurityline cs,customer c,securitynature sn " & _
                                " where cs.custno=c.code and sn.code=cs.securitycode " & _
                                " and cs.authorised=0 " & _
                                " and cs.custno=" & CStr(lngCustNo) & _
                                " order by cs.securitycrlineno"
            Return OpenDataTable(sSelect, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForModify", gModuleName)
        End Try
    End Function
    Public Function Pass( _
                  ByVal AuthoId As Enums.EnumClass.AuthoIDEnum, _
                  ByVal iBranchId As Integer, _
                  ByVal pAcno_CustNo As Double, _
                  ByVal lgCrLineNo As Integer, _
                  ByVal iLmtNo_SecNo As Short, _
                  ByVal iSpr As Integer _
                ) _
                As Boolean
        Dim cusrqty As String
        Dim cInsurance As dInsuranceMaster
        Dim crLimit As dSecurityDetails
        Try
            ' Stays True unless one of the dependent Pass calls returns False.
            Pass = True

            ' Sets authorised back to 0 and records the supervisor. For Modification and Deletion
            ' only rows pending that change (authorised 1 or 2) match. Any other AuthoId updates
            ' the line whatever its current authorised value.
            cusrqty = "update customersecurityline set authorised=0,supervisor=" & iSpr & _
                      " where custno=" & pAcno_CustNo & _
                      " and securitycrlineno=" & lgCrLineNo
            Select Case AuthoId
                Case Enums.EnumClass.AuthoIDEnum.Modification
                    cusrqty = cusrqty & " and authorised=1"
                Case Enums.EnumClass.AuthoIDEnum.Deletion
                    cusrqty = cusrqty & " and authorised=2"
            End Select
            ExecuteQuery(cusrqty, True)

            ' Security details are passed before insurance, and a failure in the first means the
            ' insurance Pass is never called.
            crLimit = New dSecurityDetails
            If Not crLimit.Pass(AuthoId, iBranchId, pAcno_CustNo, lgCrLineNo, iLmtNo_SecNo, iSpr, True) Then
                Pass = False
                Exit Function
            End If
            cInsurance = New dInsuranceMaster
            If Not cInsurance.Pass(AuthoId, iBranchId, pAcno_CustNo, lgCrLineNo, iLmtNo_SecNo, iSpr, True) Then
                Pass = False
                Exit Function
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            ' Finally also runs after Exit Function, so both references are cleared on every path.
            cInsurance = Nothing
            crLimit = Nothing
        End Try
    End Function
    Public Function Reject( _
                    ByRef AuthoId As Enums.EnumClass.AuthoIDEnum, _
                    ByVal iBranchId As Integer, _
                    ByVal pAcno_CustNo As Double, _
                    ByVal lgSecCrLineNo As Integer, _
                    ByVal iLmtNo_SecNo As Short, _
                    ByVal iSpr As Integer _
                ) _
                As Boolean
        Dim tmpCusrqty As String
        Dim dtSecDet As DataTable
        Dim dblAvail As Decimal
        Dim crLimit As New dSecurityDetails
        Dim cInsurance As New dInsuranceMaster
        Dim sdNatures As New dSecurityNature
        Dim dtNatures As DataTable
        Try
            Reject = True
            tmpCusrqty = ""
            ' Rejecting a Create also sets status=9, the value that GetAvailableDrawingPower
            ' leaves out. Deletion and Modification only reset authorised and the supervisor.
            If AuthoId = Enums.EnumClass.AuthoIDEnum.Create Then
                tmpCusrqty = "update customersecurityline set authorised=0,supervisor=" & iSpr & ",status=9"
            Else
                If AuthoId = Enums.EnumClass.AuthoIDEnum.Deletion OrElse AuthoId = Enums.EnumClass.AuthoIDEnum.Modification Then
                    tmpCusrqty = "update customersecurityline set authorised=0,supervisor=" & iSpr
                End If
            End If

            ' Unlike Pass, this update also requires a matching branchcode.
            tmpCusrqty = tmpCusrqty & " where branchcode=" & iBranchId & " and custno=" & pAcno_CustNo & " and securitycrlineno=" & lgSecCrLineNo
            Select Case AuthoId
                Case Enums.EnumClass.AuthoIDEnum.Modification
                    tmpCusrqty = tmpCusrqty & " and authorised=1"
                Case Enums.EnumClass.AuthoIDEnum.Deletion
                    tmpCusrqty = tmpCusrqty & " and authorised=2"
            End Select
            ExecuteQuery(tmpCusrqty, True)

            ' A failed security-details reject returns False at once. A failed insurance reject
            ' only sets False, so the UsedAmount adjustment below still runs.
            If Not crLimit.Reject(AuthoId, iBranchId, pAcno_CustNo, lgSecCrLineNo, iSpr, True) Then
                Reject = False
                Exit Function
            End If

            If Not cInsurance.Reject(AuthoId, iBranchId, pAcno_CustNo, lgSecCrLineNo, iSpr, True) Then
                Reject = False
            End If

            ' The line is read again after the update; the Double customer number is narrowed to
            ' Integer for GetRecord.
            dtSecDet = GetRecord(pAcno_CustNo, lgSecCrLineNo)
            If dtSecDet.Rows.Count > 0 Then
                dblAvail = dtSecDet.Rows(0).Item("securityvalue")

                dtNatures = sdNatures.GetRecord(CShort(dtSecDet.Rows(0).Item("SecurityCode")))
                If dtNatures.Rows.Count <> 0 AndAlso Not IsDBNull(dtNatures.Rows(0)("UsedAmount")) Then
                    ' Takes the line's security value off the nature's running UsedAmount; e.g.
                    ' 50000 used minus a 20000 security leaves 30000. A null UsedAmount is left as
                    ' it is, and the change is saved through sdNatures.
                    dtNatures.Rows(0)("UsedAmount") = dtNatures.Rows(0)("UsedAmount") - dblAvail
                    If Not sdNatures.InsertUpdateRecord(dtNatures) Then
                        Reject = False
                    End If
                End If
            End If

            dtSecDet = Nothing
            dtNatures = Nothing
            cInsurance = Nothing
            crLimit = Nothing
            sdNatures = Nothing

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function
    Public Function GetAvailableDrawingPower(ByVal lgCustNo As Integer, ByVal vWorkingdate As Date) As Decimal
        Dim dtDetail As New DataTable
        Dim strSQL As String
        Try
            ' The available figure is the total drawing power minus the total used amount. It
            ' counts only lines with authorised=0, a renewal date on or after the working date,
            ' and a status other than 9, where a null status counts as 0. Lines with drawing power
            ' 100000 and 60000 and usage 30000 give 130000. With no matching lines both sums are
            ' null, so the result is 0.
            strSQL = "select " & GetIsNullForSQL() & "(sum(drawingpower),0)-" & _
                    GetIsNullForSQL() & "(sum(usedamount),0) from customersecurityline c " & _
                    "where c.authorised=0 and c.renewaldate>='" & GetDateStringForSQL(vWorkingdate, False) & _
                        "' and c.custno=" & lgCustNo & " and " & GetIsNullForSQL() & "(c.status,0)<>9"
            dtDetail = OpenDataTable(strSQL, dtDetail, TableName)
            If dtDetail.Rows.Count > 0 _
                    AndAlso Not IsDBNull(dtDetail.Rows(0)) Then
                ' The single aggregate value comes back as Object and is converted to Decimal on
                ' return.
                Return dtDetail.Rows(0)(0)
            End If
            Return 0
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetAvailableDrawingPower", gModuleName)
        End Try

    End Function
    Public Function GetListForUpdatingFromLimit(ByVal lgCustNo As Integer, ByVal vWorkingdate As Date) As DataTable
        Dim SelectSQL As String
        Try
            ' Uses the same authorised and renewal-date filter as GetAvailableDrawingPower but
            ' without the status check. The date is formatted with SQLDATEFORMAT(False) instead of
            ' GetDateStringForSQL.
            SelectSQL = "select custno,securitycrlineno,securityvalue,drawingpower,margin,usedamount " & _
                        " from customersecurityline where custno=" & lgCustNo & _
                        " and authorised=0 and renewaldate>='" & vWorkingdate.ToString(SQLDATEFORMAT(False)) & "' " & _
                        " order by securitycrlineno"
            Return OpenDataTable(SelectSQL, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForUpdatingFromLimit", gModuleName)
        End Try
    End Function
    Public Function GetDistSecurityLstForChgReg(ByVal lgCustNo As Integer) As DataTable
        Try
            ' Lists each distinct security code for the customer, with its description, among
            ' lines whose ischargesreg is 0 or null.
            Dim sSelect As String = "select distinct(c.securitycode),sn.descr " & _
                                    "from customersecurityline c,securitynature sn " & _
                                    "Where c.custno = " & CStr(lgCustNo) & _
                                    " And (c.ischargesreg = 0 Or c.ischargesreg Is Null) " _
                                    & " and sn.code=c.securitycode"
            Return OpenDataTable(sSelect, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetDistSecurityLstForChgReg", gModuleName)
        End Try
    End Function
    Public Function GetListToUpdateSecChgReg(ByVal lgCustNo As Integer, ByVal intSecCode As Short, _
                                        ByVal intChgReg As Short) As DataTable
        Try
            Dim sSelect As String = "select securitycrlineno,ischargesreg,registrationdate, " & _
                                     "receiptref,authoritynature " & _
                                     "from customersecurityline where  custno=" & CStr(lgCustNo) & _
                                     " and securitycode=" & CStr(intSecCode)
            ' Comparing the Short with False checks for 0. A value of 0 selects lines with
            ' ischargesreg 0 or null, 1 selects lines with 1, and any other value adds no filter,
            ' returning all the customer's lines for that code.
            If intChgReg = False Then
                sSelect &= " and (ischargesreg=0 or ischargesreg is null)"
            ElseIf intChgReg = 1 Then
                sSelect &= " and ischargesreg=1"
            End If
            Return OpenDataTable(sSelect, TableName)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListToUpdateSecChgReg", gModuleName)
        End Try
    End Function
End Class
