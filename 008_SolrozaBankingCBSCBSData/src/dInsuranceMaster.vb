' Reads and maintains InsuranceMaster rows, addressed either by account and limit number or by
' customer number and security code; GetRecord can read a second table, insurancemasterentry,
' instead. InsertUpdateRecord saves an edited DataTable. Pass and Reject write the supervisor code
' onto matching rows, and Reject can also set status 9, which GetMinInsuranceDate skips.
' GetMinInsuranceDate and GetExpDateForInterest read renewal dates. SQL text is built from the
' arguments, and every exception is wrapped by LANVOVEXError and rethrown.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports System
Public Class dInsuranceMaster
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsuranceMaster"
    Protected Const TableName As String = "InsuranceMaster"

    Public Sub New()
        Const lMethName As String = "New"
    End Sub

    ''' <summary>
    ''' IsDummy switches the source to insurancemasterentry, but OpenDataTable is still given
    ''' "InsuranceMaster" as the table name. For example, Acno_CustNo 500, LimitNo_SecId 2,
    ''' SecuritySrNo 1 with blnByCustNo True give "custno=500 and securitycode=2 and
    ''' securitysrno=1"; with blnByCustNo Nothing or False they give "acno=500 and limitno=2 and
    ''' securitysrno=1". A supplied sQuery replaces the whole query.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByRef sQuery As Object = Nothing, Optional ByVal IsforDeposit As Boolean = False) As DataTable
        Const lMethName As String = "GetRecord"
        Dim bNewCustSecLine As Boolean
        Dim sSql, strAcno, strSecCode, sWherePart As String
        Dim sTableName As String
        Try

            If IsNothing(IsNewCustSecLine) = True Then
                bNewCustSecLine = False
            Else
                bNewCustSecLine = IsNewCustSecLine
            End If
            sTableName = TableName
            If IsDummy Then
                sTableName = "insurancemasterentry"
            End If
            If IsNothing(sQuery) = True Then
                strAcno = " acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
                ' Only a value of True switches to the customer key; under Option Strict Off the
                ' Object is converted when it is compared.
                If IsNothing(blnByCustNo) = False Then
                    If blnByCustNo = True Then
                        strSecCode = " securitycode="
                        strAcno = " custno=" & Acno_CustNo & " and " & strSecCode & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
                    End If
                End If

                sWherePart = dbHelper.GetSelectQuery(sTableName) & " where " & strAcno
                ' Narrows the result to rows with Flag 9 when the caller asks for deposit records.
                If IsforDeposit Then sWherePart += " and Flag = 9 "

                sSql = sWherePart
            Else
                sSql = sQuery
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Const lMethName As String = "InsertUpdateRecord"

        Try
            Return UpdateDataTable(rs, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Sets the supervisor on every row in the branch that matches the key. Any non-Nothing
    ''' blnByCustNo, even False, selects the customer form (custno, securitycode, custseclineno);
    ''' this differs from GetRecord, which needs True. pCustSecLineNo is used only in that form. The
    ''' function returns True whenever the statement runs, whatever number of rows it changed.
    ''' </summary>
    Public Function Pass(ByRef AuthoId As Enums.EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal pAcno_CustNo As Double, ByVal pCustSecLineNo As Integer, ByVal iLmtNo_SecNo As Short, ByVal iSpr As Integer, Optional ByRef blnByCustNo As Object = Nothing) As Boolean
        Const lMethName As String = "Pass"
        Dim sUpdateQ As String
        Dim iCnt As Integer
        Dim WhereCls As String
        Try


            Pass = True
            sUpdateQ = "update InsuranceMaster set supervisor=" & iSpr & " where branchcode=" & iBranchId
            If IsNothing(blnByCustNo) = False Then
                WhereCls = " and custno=" & pAcno_CustNo & " and securitycode=" & iLmtNo_SecNo & " and custseclineno=" & pCustSecLineNo
            Else
                WhereCls = " and acno=" & pAcno_CustNo & " and limitno=" & iLmtNo_SecNo
            End If
            sUpdateQ = sUpdateQ & WhereCls
            Select Case AuthoId
                Case 14, 15
            End Select

            iCnt = ExecuteQuery(sUpdateQ, True, 180)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the statement runs. In the customer form, iLmtNo_SecNo is compared
    ''' with custseclineno rather than with securitycode as in Pass, and any non-Nothing blnByCustNo
    ''' selects this form.
    ''' </summary>
    Public Function Reject(ByRef AuthoId As Enums.EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal pAcno_CustNo As Double, ByVal iLmtNo_SecNo As Short, ByVal iSpr As Integer, Optional ByRef blnByCustNo As Object = Nothing) As Boolean
        Const lMethName As String = "Reject"
        Dim iCnt As Integer
        Dim WhereCls As String

        Try
            Dim sUpdateQ As String = ""

            Reject = True
            ' AuthoId 14 or 70 also sets status 9, which the list and date queries skip. AuthoId
            ' 15, 69 or Modification only records the supervisor.
            If AuthoId = 14 Or AuthoId = 70 Then
                sUpdateQ = "update InsuranceMaster set supervisor=" & iSpr & ",status=9"
            ElseIf AuthoId = 15 Or AuthoId = 69 Or AuthoId = Enums.EnumClass.AuthoIDEnum.Modification Then
                sUpdateQ = "update InsuranceMaster set supervisor=" & iSpr
            End If


            sUpdateQ = sUpdateQ & " where branchcode=" & iBranchId

            If IsNothing(blnByCustNo) = False Then
                WhereCls = " and custno=" & pAcno_CustNo & " and custseclineno=" & iLmtNo_SecNo
            Else
                WhereCls = "  and acno=" & pAcno_CustNo & " and limitno=" & iLmtNo_SecNo
            End If
            sUpdateQ = sUpdateQ & WhereCls
            Select Case AuthoId
                Case 14, 15
            End Select
            iCnt = ExecuteQuery(sUpdateQ, True, 180)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the earliest renewal date across every limit of the account, ignoring Status 9 rows;
    ''' lgBranchId is not part of the query. When no row qualifies, MIN still returns one row
    ''' holding NULL, so the result stays the empty string. Callers therefore get either "" or a
    ''' date value in an Object.
    ''' </summary>
    Public Function GetMinInsuranceDate(ByVal dAcno As Double, ByVal lgBranchId As Integer) As Object
        Const lMethName As String = "GetMinInsuranceDate"
        Dim sQuery As String
        Dim RsEntries As DataTable
        Try


            GetMinInsuranceDate = ""


            sQuery = "select min(renewaldate) from InsuranceMaster where acno=" & dAcno & " and " & GetIsNullForSQL() & "(status,0)<>9"
            RsEntries = OpenDataTable(sQuery, TableName, True)

            If RsEntries.Rows.Count > 0 Then
                If Not IsDBNull(RsEntries.Rows(0).Item(0)) Then
                    GetMinInsuranceDate = RsEntries.Rows(0).Item(0)

                End If
            End If

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        Finally
            RsEntries = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the renewal dates for the account and limit that fall on or before pIntEndDate,
    ''' formatted by GetDateStringForSQL and quoted. Rows of any status are returned. Acno_CustNo is
    ''' compared only with acno, and a supplied sQuery replaces the whole query.
    ''' </summary>
    Public Function GetExpDateForInterest(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal pIntEndDate As Date, Optional ByRef sQuery As Object = Nothing) As DataTable
        Const lMethName As String = "GetExpDateForInterest"

        Dim sSql As String
        Try
            Dim bNewCustSecLine As Boolean = False

            Dim strAcno As String
            Dim sTableName As String = TableName
            If IsNothing(sQuery) = True Then

                strAcno = " acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId
                strAcno += " and RenewalDate <= '" & GetDateStringForSQL(pIntEndDate, False) & "' "

                sSql = "select renewalDate from " & sTableName & " where " & strAcno
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, TableName, True)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

End Class
