' Reads and writes the SecurityData table, where each security is stored as one row per field,
' keyed by branch, account, limit, serial and field number, with its value in a date, numeric or
' text column. Every method builds its SQL by joining the arguments into text, runs it through the
' inherited OpenDataTable or ExecuteQuery, and rethrows any failure wrapped by LANVOVEXError with
' a method label and gModuleName. GetNextSerialNumber supplies the serial for a new security under
' an account and limit. Rows set to status 9 by CloseMarkingForAcClose are left out of the
' display, detail and total queries. Where the SQL differs by database, DBType chooses between an
' Oracle form and a form using isnull and convert.
Option Explicit On 

Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dSecurityData
    Inherits DataCommon
#Region "Variable"
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityData"
    ''' <summary>
    ''' Used both as the table whose column list dbHelper builds and as the name given to the
    ''' returned DataTables.
    ''' </summary>
    Protected Const TableName As String = "SecurityData"
    Private Const SECVARCONSTNAME As String = "SecurityValue"
#End Region
    ''' <summary>
    ''' Loads the single field row matching all five key parts; when sQuery is supplied, it is run
    ''' as given and the key arguments are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short, ByVal pFieldNumber As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim sSQL As String
        Try
            If IsNothing(sQuery) Then
                sSQL = "Select " & dbHelper.GetFieldNames(TableName) & " from SecurityData Where BranchCode=" & pBranchCode & " And Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SerialNumber=" & pSerialNumber & " And FieldNumber=" & pFieldNumber
            Else
                sSQL = sQuery
            End If
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever the inherited UpdateDataTable reports for the pending changes in rs.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return (UpdateDataTable(rs))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Public Function GetNextSerialNumber(ByVal pAcno As Double, ByVal pLimitNumber As Short) As Integer
        Dim dt As DataTable
        Try
            ' The filter has no branch, so serials count across branches for the account and
            ' limit. Gaps are not reused: with serials 1, 2 and 5 the result is 6. With no rows,
            ' Max is NULL, NULL+1 stays NULL, and the method returns 1.
            dt = OpenDataTable("Select Max(SerialNumber)+ 1 As NewValue From SecurityData Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber)
            ' An aggregate query yields one row even when nothing matches, so the DBNull test is
            ' the usual path to 1.
            If dt.Rows.Count > 0 Then
                Return CInt(IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0)))
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName)
        End Try
    End Function
    Public Function GetList(ByVal pAcno As Double, ByVal pLimitNumber As Short) As DataTable
        Dim sSQL As String
        Try
            ' Returns only key columns, grouped by serial and then field, so all field rows of one
            ' security come together. There is no status or branch filter.
            sSQL = "Select BranchCode,Acno,LimitNumber,SerialNumber,FieldNumber From SecurityData Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " Order By SerialNumber,FieldNumber"
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function GetList_SerialNo(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short) As DataTable
        Dim sSQL As String
        Try
            ' The same key listing limited to one serial, so the SerialNumber ordering has no
            ' effect here.
            sSQL = "Select BranchCode,Acno,LimitNumber,FieldNumber From SecurityData Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SerialNumber=" & pSerialNumber & " Order By SerialNumber,FieldNumber"
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName)
        End Try
    End Function
    Public Function GetSecurityDataListForDisplay(ByVal pAcno As Double, ByVal pLimitNumber As Short) As DataTable
        Dim sSQL As String
        Try
            ' The join through LimitAccount keeps only securities whose base code matches the
            ' limit's own. SC.FieldNumber=99 together with SC.FieldNumber=SD.FieldNumber also
            ' forces SD.FieldNumber to 99, giving one ValueN per serial.
            sSQL = "Select SD.SerialNumber,SD.ValueN From LimitAccount L,SecurityData SD,SecurityCaption SC Where L.AcNo = SD.AcNo And L.LimitNumber = SD.LimitNumber And SC.SecurityBaseCode=L.SecurityBaseCode And SD.SecurityBaseCode=SC.SecurityBaseCode And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber And L.Acno=" & pAcno & " And L.LimitNumber=" & pLimitNumber & " and SD.status <> 9 "
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function
    Public Function GetSecurityDataList(ByVal pAcno As Double, ByVal pLimitNumber As Short) As DataTable
        Dim sSQL As String
        Try


            sSQL = "Select SD.SerialNumber,SD.ValueN,SD.SecurityBaseCode " & _
            ",case when SD.Securitytype = 0 then 'Primary' else 'Collateral' end as SecurityType,SM.MortgageNo "
            ' Correlated on serial: it returns the field 12 text of a base code 3 security and
            ' NULL for serials of any other base code. If more than one row matched for a serial,
            ' the database would reject the scalar subquery.
            sSQL = sSQL & " ,(select ValueV from securitydata where acno =" & pAcno & " and LimitNumber=" & pLimitNumber & " and SecurityBaseCode =3 and FieldNumber =12 and securitydata.SerialNumber =sd.SerialNumber ) as regno  "

            ' The outer join keeps securities with no SecurityMaster match, and their MortgageNo
            ' comes back NULL.
            sSQL = sSQL & " From SecurityCaption SC,SecurityData SD left outer join securitymaster SM on SD.SecurityBaseCode=SM.SecurityBaseCode and SD.Securityid = SM.Securityid  " & _
            " Where SD.SecurityBaseCode=SC.SecurityBaseCode " & _
            "And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber And SD.Acno=" & pAcno & " And SD.LimitNumber=" & pLimitNumber & " and SD.status <> 9 "

            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns every caption of one security in screen order, TabIndex and then FieldNumber, each
    ''' paired with its stored value rendered as text.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSerialNo As Short) As DataTable
        Dim sSQL As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The first non-null of date, number and text is used. A date becomes DD/MM/YYYY,
                ' and a number is zero-padded to fourteen integer digits with five decimals, so
                ' 1250.5 gives 00000000001250.50000.
                sSQL = "Select " & dbHelper.GetFieldNames("SecurityCaption", "SC") & ", " & _
                        "Case when SD.ValueD Is Not Null then to_char(SD.ValueD,'DD/MM/YYYY')  " & _
                        "when SD.ValueN Is Not Null then to_char(SD.ValueN,'00000000000000.00000') Else SD.ValueV End as Value,NVL(SD.SecurityID,0) as SecurityID,NVL(SD.SecurityType,0) as SecurityType " & _
                        " From SecurityCaption SC,SecurityData SD Where SC.SecurityBaseCode = SD.SecurityBaseCode And " & _
                        "AcNo = " & pAcno & " And SD.LimitNumber=" & pLimitNumber & " And SC.FieldNumber = SD.FieldNumber " & _
                        "And SD.SerialNumber=" & pSerialNo & " and SD.status <> 9 " & _
                        "Order By SC.TabIndex,SC.FieldNumber"
            Else

                ' Style 103 also gives dd/mm/yyyy, but the number goes through decimal(19,5)
                ' without padding, so 1250.5 gives 1250.50000. Here too, a missing SecurityID or
                ' SecurityType comes back as 0.
                sSQL = "Select SC.*,coalesce(convert(varchar,SD.ValueD,103),convert(varchar(20),convert(decimal(19,5),SD.ValueN)),SD.ValueV) as Value,isnull(SD.SecurityID,0) as SecurityID,isnull(SD.SecurityType,0) as SecurityType " & _
                        " From SecurityCaption SC,SecurityData SD Where SC.SecurityBaseCode = SD.SecurityBaseCode And " & _
                        "AcNo = " & pAcno & " And SD.LimitNumber=" & pLimitNumber & " And SC.FieldNumber = SD.FieldNumber " & _
                        "And SD.SerialNumber=" & pSerialNo & " and SD.status <> 9 " & _
                        "Order By SC.TabIndex,SC.FieldNumber"

            End If
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try
    End Function

    Public Function GetSecutiyValue(ByVal pAcno As Double, ByVal PValueGS As Integer, Optional ByVal isForAutho As Boolean = False) As DataTable
        Dim sSQL As String
        Try
            ' Distinct removes repeated rows from the view join. Only en-US descriptions pass the
            ' langid test, and StockValue is always returned as 0.
            sSQL = "select Distinct sd.acno, sd.LimitNumber as LimitNo,sd.SerialNumber as SerialNo,sn.Descr,sd.SecurityValue as Amount," & _
                       "Quantity as Qty,NetWeight as NetWeight, 0 as StockValue " & _
                       " from goldsecurityview sd,SecurityNature sn   where sd.securitycode = sn.code " & _
                       " and sn.basecode = " & PValueGS & " and sd.Acno = " & pAcno & " and (UPPER(sn.langid) = UPPER('en-US'))  "
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecutiyValue", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Writes the new value into the field 99 rows for the account, limit and base code, then into
    ''' stockvalue of every securitydetails row for that account and limit, whatever the base code.
    ''' It returns True only after both statements run.
    ''' </summary>
    Public Function UpdateSecurityValue(ByVal mNewval As Decimal, ByVal mAcno As Double, ByVal mLimitNo As Integer, ByVal mSecCode As Integer) As Boolean
        Dim sSQL As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The correlated IN keeps only rows whose securitycode exists in securitynature.
                ' The other branch gets the same restriction through UPDATE ... FROM with a join.
                sSQL = "update securitydata s set s.valuen= " & mNewval & " where s.securitycode in (select code from securitynature where " & _
                    " s.securitycode = code) and acno = " & mAcno & " and limitnumber = " & mLimitNo & " and securitybasecode  = " & mSecCode & _
                    " and fieldnumber = 99"
                ExecuteQuery(sSQL)
                sSQL = "update securitydetails set stockvalue = " & mNewval & " where " & _
                                        "acno = " & mAcno & " and limitno = " & mLimitNo
                ExecuteQuery(sSQL)

            Else
                sSQL = "update securitydata set valuen= " & mNewval & " from SecurityData sd,Securitynature sn where " & _
                       " acno = " & mAcno & " and limitnumber = " & mLimitNo & " and securitybasecode  = " & mSecCode & _
                       " and fieldnumber = 99 and sd.securitycode = sn.code "
                ExecuteQuery(sSQL)
                sSQL = "update securitydetails set stockvalue = " & mNewval & " where " & _
                                        "acno = " & mAcno & " and limitno = " & mLimitNo
                ExecuteQuery(sSQL)

            End If
            UpdateSecurityValue = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Deletes all security rows of the account, but only when it has some and no limitaccount row
    ''' exists. In any other case nothing is changed.
    ''' </summary>
    Public Function DeleteSecurityDataWithoutLimit(ByVal pAcNo As Double) As Boolean
        Dim sSQL As String
        Dim dt As DataTable
        Try
            sSQL = "Select * from securitydata where Acno=" & pAcNo
            dt = OpenDataTable(sSQL)
            If dt.Rows.Count > 0 Then
                sSQL = "Select * from limitaccount where Acno=" & pAcNo
                dt = OpenDataTable(sSQL)
                If dt.Rows.Count = 0 Then
                    sSQL = "Delete from securitydata where acno=" & pAcNo
                    ExecuteQuery(sSQL)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "HaveSecurityDataWithoutLimitForAcNo", gModuleName)
        End Try
    End Function
    Public Function GetDepositRateforSec(ByVal pAcno As Double) As DataTable
        Dim sSQL As String
        Try
            ' GetIsNullForSQL supplies the database's null-replacement function, so an account
            ' with no rows for base code 6, field 8 and type 0 yields a Rate of 0.
            sSQL = "select " & GetIsNullForSQL & "(max(valuen),0)  as Rate from securitydata where securitybasecode = 6 and acno = " & pAcno & " and fieldnumber = 8  and securitytype = 0 "
            Return OpenDataTable(sSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositRateforSec", gModuleName)
        End Try

    End Function

    Public Function CloseMarkingForAcClose(ByVal pAcno As Double, ByVal pLimitno As Integer) As Boolean
        Dim sSQL As String
        Try

            ' A pLimitno of 0 or less marks every limit of the account. For example, 2 marks only
            ' limit 2.
            sSQL = "update securitydata set status = 9 where acno = " & pAcno
            If pLimitno > 0 Then
                sSQL = sSQL & " and Limitnumber=" & pLimitno
            End If
            ExecuteQuery(sSQL)
            CloseMarkingForAcClose = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CloseMarkingForAcClose", gModuleName)
        End Try

    End Function
    Public Function GetTotalSecurityAmtForSecId(ByVal pSecId As Integer) As DataTable
        Dim sSQL As String
        Try
            ' Totals the field 99 values that point to this security id across open limits:
            ' l.todatint 0 or NULL, and no status 9 on the data row, the limit or the account.
            ' Each null function turns a NULL status into 0 so it passes the <> 9 test, and the
            ' total is 0 when nothing matches.
            sSQL = "select " & GetIsNullForSQL() & "(sum(valueN),0) as TotalSec from securitydata s,limitaccount l " & _
                        "where s.acno=l.acno and s.limitnumber = l.limitnumber and s.securityid = " & pSecId & " and " & GetIsNullForSQL() & "(s.status,0) <> 9 " & _
                        "and fieldnumber = 99 and s.acno in(select acno from accounts where " & GetIsNullForSQL() & "(status,0) <> 9) " & _
                        "and " & GetIsNullForSQL() & "(l.status,0) <> 9 and " & GetIsNullForSQL() & "(l.todatint,0)=0 "
            Return (OpenDataTable(sSQL, TableName))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalSecurityAmtForSecId", gModuleName)
        End Try
    End Function

End Class
