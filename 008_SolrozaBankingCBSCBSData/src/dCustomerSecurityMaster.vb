''' <summary>
''' Reads and writes the CustomerSecurityMaster rows that hold each customer's security credit
''' lines, which are numbered per customer by SecurityCrLineNo. InsertUpdateRecord numbers new rows
''' through GetNextSecCrLineNo before saving them. UpdateUsedAmtForCustNo spreads an amount across a
''' customer's lines by changing UsedAmount, and GetAvailableDrawingPower subtracts that same
''' UsedAmount from drawing power. Every query goes through the inherited OpenDataTable or
''' UpdateDataTable, and every failure is rethrown through LANVOVEXError with this module name.
''' </summary>
Public Class dCustomerSecurityMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerSecuriyMaster"
    Protected Const TableName As String = "CustomerSecurityMaster"

#Region "Get Record"
    Public Function GetRecord(ByVal pCustNo As Integer, ByVal pSecLineNo As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim strSql As String
        Try

            ' A non-blank sQuery replaces the built query entirely, so pCustNo and pSecLineNo are
            ' ignored in that case.
            If sQuery.Trim <> "" Then
                strSql = sQuery
            Else
                strSql = dbHelper.GetSelectQuery(TableName) & " Where CustNo=" & pCustNo & " And SecurityCrLineNo=" & pSecLineNo
            End If

            Return OpenDataTable(strSql, dt, TableName)


        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetRecord", gModuleName)
        End Try
    End Function
#End Region

#Region "Insert Update Record"
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim lgSecCrLineNo As Integer
        Dim dr As DataRow

        Try
            'In case of Insert Set SecurityCrLineNo as Max+1
            lgSecCrLineNo = 0
            ' New rows share one counter. The next number is looked up once, from the CustNo of
            ' the first Added row, and then incremented, so two new lines for a customer whose
            ' highest line is 3 get 4 and 5. Rows in other states keep their numbers.
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If lgSecCrLineNo = 0 Then lgSecCrLineNo = GetNextSecCrLineNo(dr("CustNo"))
                    dr("SecurityCrLineNo") = lgSecCrLineNo
                    lgSecCrLineNo = lgSecCrLineNo + 1
                End If
            Next

            ' The numbers are written into the rows before UpdateDataTable runs, so they are part
            ' of the data it saves.
            Return UpdateDataTable(dt)

        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetRecord", gModuleName)
        End Try

    End Function
#End Region


#Region "Get Next SecCrLineNo "
    Public Function GetNextSecCrLineNo(ByVal lgCustNo As Integer) As Int16
        Dim dt As New DataTable
        Try

            ' An aggregate without GROUP BY returns one row even when the customer has no lines.
            ' MAX is then NULL and the next number is 1; otherwise it is the highest existing
            ' number plus one, narrowed to Int16.
            dt = OpenDataTable("select max(SecurityCrLineNo)+ 1 as NewValue from CustomerSecurityMaster  where Custno=" & lgCustNo, dt, TableName)
            If dt.Rows.Count <> 0 Then
                If IsDBNull(dt.Rows(0).Item(0)) Then
                    Return 1
                Else
                    Return Convert.ToInt16(dt.Rows(0).Item(0))
                End If
            Else
                dt = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSecCrLineNo", gModuleName)
        End Try
    End Function
#End Region

#Region "Get Available Drawing Power and Renewal Date"
    Public Function GetAvailableDrawingPower(ByVal lgCustNo As Integer, ByVal vWorkingdate As Date, Optional ByRef pMaxRenesalDate As Date = Nothing) As Decimal
        Dim strSql As String
        Dim dt As DataTable
        Try
            dt = New DataTable

            ' The result is total drawing power minus total used amount, with NULLs counted as 0
            ' per row. It covers the customer's lines with authorised=0, status other than 9 and a
            ' renewal date on or after the working date. For example, drawing powers 100000 and
            ' 50000 with used amounts 30000 and 0 give 120000.
            strSql = "select sum(" & _
                GetIsNullForSQL() & "(drawingpower,0))-sum(" & _
                GetIsNullForSQL() & "(usedamount,0))" & _
                ",max(Renewaldate) as MaxRenesalDate" & _
                " from customersecuritymaster c" & _
                " where c.authorised=0 and c.renewaldate>='" & GetDateStringForSQL(vWorkingdate) & "'" & _
                " and c.custno=" & lgCustNo & " and " & GetIsNullForSQL() & _
                "(c.status,0)<>9"
            dt = OpenDataTable(strSql, dt, TableName)
            ' With no qualifying lines the sums are NULL, so the function returns the Decimal
            ' default 0 and pMaxRenesalDate keeps whatever the caller passed in.
            If dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0).Item(0)) Then
                GetAvailableDrawingPower = dt.Rows(0).Item(0)
                pMaxRenesalDate = GetDateFromDB(dt.Rows(0).Item("MaxRenesalDate"))
            End If

            dt = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableDrawingPower", gModuleName)
        End Try
    End Function
#End Region

#Region "Get Security List for Charge Registration"
    Public Function GetDistSecurityLstForChgReg(ByVal lgCustNo As Integer) As DataTable
        Try
            ' Lists each security code once, with its securitynature description, for lines whose
            ' charge registration flag is 0 or NULL.
            Dim strSQL As String = "select distinct(c.securitycode),sn.descr from customersecuritymaster c,securitynature sn" & _
                                    " Where c.custno = " & lgCustNo & " And (c.ischargesreg = 0 Or c.ischargesreg Is Null) " & _
                                    " and sn.code=c.securitycode"

            Return OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDistSecurityLstForChgReg", gModuleName)
        End Try
    End Function
#End Region

#Region "Get List by CustNo"
    Public Function GetListByCustNo(ByVal lngCustNo As Integer) As DataTable
        Try
            ' Only custno is selected, giving one row per security line of the customer, so the
            ' row count tells whether the customer has any lines.
            Dim strSQL As String = "select custno from customersecuritymaster" & _
                                    " where custno=" & lngCustNo

            Return OpenDataTable(strSQL, TableName)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByCustNo", gModuleName)
        End Try
    End Function
#End Region

#Region "Update Used Amount for CustNo based on Account Disbursement Amount"
    Public Function UpdateUsedAmtForCustNo(ByVal lngCustNo As Integer, ByVal dblAmount As Decimal, ByVal blnAddUsedAmount As Boolean) As Boolean

        Dim dt As DataTable
        Dim strSql As String
        Dim i As Int32
        Try
            ' Adding fills lines in ascending SecurityCrLineNo order and releasing empties them in
            ' descending order, so the last line filled is the first one freed.
            If blnAddUsedAmount = True Then
                strSql = "select " & dbHelper.GetFieldNames("customersecuritymaster") & _
                " from customersecuritymaster where custno=" & lngCustNo & _
                " order by SecurityCrLineNo"
                dt = OpenDataTable(strSql, TableName)

                ' i starts at its default 0. Each line takes as much of the amount as its headroom
                ' allows and passes the rest on, and lines already at or above their drawing power
                ' are skipped. Adding 40 to a line with drawing power 100 and used 80, then a line
                ' with drawing power 50 and used 0, leaves them at 100 and 20. If the rows run out
                ' first, the remaining amount is not applied anywhere.
                While dblAmount > 0 And i <= dt.Rows.Count - 1
                    ' Appending an empty string before Val turns NULL fields into 0.
                    If Val(dt.Rows(i).Item("UsedAmount") & "") < Val(dt.Rows(i).Item("DrawingPower") & "") Then
                        dt.Rows(i).Item("UsedAmount") = Val(dt.Rows(i).Item("UsedAmount") & "") + dblAmount
                        If Val(dt.Rows(i).Item("UsedAmount") & "") > Val(dt.Rows(i).Item("DrawingPower") & "") Then
                            dblAmount = Val(dt.Rows(i).Item("UsedAmount") & "") - Val(dt.Rows(i).Item("DrawingPower") & "")
                            dt.Rows(i).Item("UsedAmount") = Val(dt.Rows(i).Item("DrawingPower") & "")
                        Else
                            dblAmount = 0
                        End If
                    End If

                    i = i + 1
                End While

            Else
                strSql = "select " & dbHelper.GetFieldNames("customersecuritymaster") & _
                " from customersecuritymaster where custno=" & lngCustNo & _
                " order by SecurityCrLineNo desc"
                dt = OpenDataTable(strSql, TableName)

                While dblAmount > 0 And i <= dt.Rows.Count - 1
                    If Val(dt.Rows(i).Item("UsedAmount") & "") > 0 Then
                        dt.Rows(i).Item("UsedAmount") = Val(dt.Rows(i).Item("UsedAmount") & "") - dblAmount
                        If Val(dt.Rows(i).Item("UsedAmount") & "") < 0 Then
                            dblAmount = Math.Abs(dt.Rows(i).Item("UsedAmount"))
                            dt.Rows(i).Item("UsedAmount") = 0
                        Else
                            dblAmount = 0
                        End If

                    End If

                    i = i + 1
                End While

            End If


            ' Rows the loop skipped or never reached are passed to UpdateDataTable unchanged.
            Return UpdateDataTable(dt)

        Catch eX As Exception
            Throw LANVOVEXError(eX, "UpdateUsedAmtForCustNo", gModuleName)
        End Try


    End Function

#End Region

#Region "Get List for Modify"
    Public Function GetListForModify(ByVal lngCustNo As Integer) As DataTable
        Dim strSql As String
        Try
            ' Joins customer for the name and securitynature for the description, and keeps lines
            ' with authorised=0 and status other than 9. Unlike GetAvailableDrawingPower there is
            ' no renewal date filter, so expired lines are listed too.
            strSql = "select cs.custno,c.name,cs.securitycrlineno, " & _
            " cs.securitycode,sn.descr,cs.securityvalue,cs.margin, " & _
            " cs.drawingpower,cs.renewaldate,cs.usedamount " & _
            " from customersecuritymaster cs,customer c,securitynature sn " & _
            " where cs.custno=c.code and sn.code=cs.securitycode " & _
            " and cs.authorised=0 and " & GetIsNullForSQL() & _
            "(cs.status,0)<>9" & _
            " and cs.custno=" & lngCustNo & _
            " order by cs.securitycrlineno"
            Return OpenDataTable(strSql, TableName)
        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetListForModify", gModuleName)
        End Try
    End Function
#End Region

#Region "Get Lists for Updating Security and Charges Registration"
    Public Function GetListForUpdatingFromLimit(ByVal lgCustNo As Integer, ByVal vWorkingdate As Date, Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strSql As String
        Try
            ' Keeps lines with authorised=0 whose renewal date is on or after the working date.
            ' There is no status filter here, and the date is formatted with SQLDATEFORMAT rather
            ' than GetDateStringForSQL.
            strSql = "select custno,securitycrlineno,securityvalue,drawingpower,margin,usedamount" & _
                            " from customersecuritymaster" & _
                            " where custno=" & lgCustNo & " and authorised=0" & _
                            " and renewaldate>='" & vWorkingdate.ToString(SQLDATEFORMAT) & "'" & _
                            " order by securitycrlineno"
            Return OpenDataTable(strSql, dt, TableName)

        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetListForUpdatingFromLimit", gModuleName)
        End Try
    End Function
#End Region

#Region "Get List to Update Security Charge Registration"
    Public Function GetListToUpdateSecChgReg(ByVal lgCustNo As Integer, _
        ByVal intSecCode As Int16, ByVal intChgReg As Int16) As DataTable
        Dim strSQL As String
        Try
            strSQL = dbHelper.GetSelectQuery("customersecuritymaster") & _
                    " where custno=" & lgCustNo & " and securitycode=" & intSecCode
            ' An intChgReg of 0 selects lines not yet charge-registered (0 or NULL) and 1 selects
            ' registered ones. Any other value adds no filter, so every line with that security
            ' code is returned.
            If intChgReg = 0 Then
                strSQL = strSQL + " and (ischargesreg=0 or ischargesreg is null)"
            ElseIf intChgReg = 1 Then
                strSQL = strSQL + " and ischargesreg=1"
            End If

            Return OpenDataTable(strSQL, TableName)
        Catch eX As Exception
            Throw LANVOVEXError(eX, "GetListToUpdateSecChgReg", gModuleName)
        End Try
    End Function
#End Region

End Class
