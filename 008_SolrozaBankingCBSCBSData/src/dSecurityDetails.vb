' Reads and writes security detail rows, either in securitydetails or, when IsDummy is set, in
' securitydetailsentry. Rows are addressed by account and limit, or by customer number with a code
' or security line number. GetRecord and GetList build the same where clause from the optional
' blnByCustNo and IsNewCustSecLine arguments, and InsertUpdateRecord numbers new non-dummy rows
' through GetNextSrNo before saving. Pass and Reject clear the authorised flag and store the
' supervisor. Reject also gives rejected new entries status 9, which GetMinSecurityDate then
' excludes.
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports System.Data

Public Class dSecurityDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityDetails"
    ''' <summary>
    ''' Also used as the DataTable name when the rows come from securitydetailsentry.
    ''' </summary>
    Protected Const TableName As String = "SecurityDetails"

    ''' <summary>
    ''' Loads one serial entry. When blnByCustNo is True, the key becomes custno plus code (for a
    ''' new customer line) or custseclineno. For example, arguments 1001, 3 and 2 with both flags
    ''' True select from SecurityDetails where custno=1001, code=3 and serialno=2.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim bIsNewCustomer As Boolean
        Dim sWhere As String
        Dim sRel As String
        Dim sSql As String
        Dim sTable As String
        Try
            If IsNothing(IsNewCustSecLine) = True Then
                bIsNewCustomer = False
            Else
                bIsNewCustomer = IsNewCustSecLine
            End If
            sTable = TableName
            If IsDummy = True Then sTable = "SecurityDetailsEntry"
            If IsNothing(sQuery) = True Then
                sWhere = " acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId
                ' A blnByCustNo that is passed but False keeps the account and limit key.
                If IsNothing(blnByCustNo) = False Then
                    If blnByCustNo = True Then
                        If bIsNewCustomer = True Then
                            sRel = " code="
                        Else
                            sRel = " custseclineno="
                        End If
                        sWhere = " custno=" & Acno_CustNo & " and " & sRel & LimitNo_SecId
                    End If
                End If

                sSql = "select * from " & sTable & " where " & sWhere & " and serialno=" & SecuritySrNo
            Else
                ' A supplied sQuery replaces the built statement, so IsDummy and the key arguments
                ' have no effect.
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Returns only the serialno column for every entry under the key, using the same key rules as
    ''' GetRecord. The serials it lists are the SecuritySrNo values GetRecord takes.
    ''' </summary>
    Public Function GetList(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByRef IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim sWhere As String
        Dim sRel As String
        Dim sSql As String
        Dim bIsNewCustomer As Boolean
        Dim sTable As String
        Try
            If IsNothing(IsNewCustSecLine) = True Then
                bIsNewCustomer = False
            Else
                bIsNewCustomer = IsNewCustSecLine
            End If

            sTable = "securitydetails"
            If IsDummy = True Then sTable = "securitydetailsentry"

            If IsNothing(sQuery) = True Then
                sWhere = " acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId
                If IsNothing(blnByCustNo) = False Then
                    If blnByCustNo = True Then
                        If bIsNewCustomer = True Then
                            sRel = " code="
                        Else
                            sRel = " custseclineno="
                        End If
                        sWhere = " custno=" & Acno_CustNo & " and " & sRel & LimitNo_SecId
                    End If
                End If
                sSql = "select serialno from " & sTable & " where " & sWhere
            Else
                sSql = sQuery
            End If
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Assigns SerialNo to rows in the Added state, then saves every change through
    ''' UpdateDataTable. Modified and deleted rows pass through without renumbering, and on the
    ''' dummy entry table even added rows keep the SerialNo they already carry.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable, ByVal IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing) As Boolean
        Dim rw As DataRow
        Dim dAcno_CustNoBefore As Double
        Dim iLmtNo_SecId As Short
        Dim nextNos As New System.Collections.Generic.Dictionary(Of String, Integer)
        Try
            For Each rw In rs.Rows
                If rw.RowState = DataRowState.Added Then
                    ' Any non-Nothing blnCstSecurityLine, even False, switches the numbering key
                    ' from AcNo and LimitNo to the row's CustNo and Code.
                    If IsNothing(blnCstSecurityLine) = True Then
                        dAcno_CustNoBefore = rw("AcNo")
                        iLmtNo_SecId = rw("LimitNo")
                    End If

                    If IsDummy = False Then
                        If IsNothing(blnCstSecurityLine) = True Then
                            ' The per-call dictionary nextNos goes to NextNumberInSave with a key
                            ' such as "1001|3" and a lambda that asks GetNextSrNo for that key.
                            rw("SerialNo") = NextNumberInSave(nextNos, dAcno_CustNoBefore & "|" & iLmtNo_SecId, Function() GetNextSrNo(dAcno_CustNoBefore, iLmtNo_SecId, False))
                        Else
                            rw("SerialNo") = NextNumberInSave(nextNos, rw("CustNo") & "|" & rw("Code"), Function() GetNextSrNo(rw("CustNo"), rw("Code"), True))
                        End If
                    End If
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns Max(SerialNo)+1 from securitydetails, never from the entry table. With serials 1 and
    ''' 2 stored it returns 3; with none, the NULL aggregate falls to 1. A blnByCustNo of True
    ''' switches the key to custno and code.
    ''' </summary>
    Public Function GetNextSrNo(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal blnByCustNo As Boolean) As Short
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "select max(SerialNo)+ 1 as NewValue from securitydetails where acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId
            If blnByCustNo = True Then
                sSql = "select max(SerialNo)+ 1 as NewValue from securitydetails where custno=" & Acno_CustNo & " and code=" & LimitNo_SecId
            End If
            rs = OpenDataTable(sSql, TableName, True)
            If rs.Rows.Count > 0 Then
                GetNextSrNo = IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0))
                Exit Function
            End If
            GetNextSrNo = 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSrNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Clears authorised and stores the supervisor on one key's securitydetails rows. Only the
    ''' presence of blnByCustNo picks the key: if passed, custno, code, custseclineno and branch;
    ''' otherwise acno, limitno and branch. It returns True whenever the statement runs without an
    ''' exception.
    ''' </summary>
    Public Function Pass(ByRef AuthoId As EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal pAcno_CustNo As Double, ByVal pCustSecLineNo As Integer, ByVal iLmtNo_SecNo As Short, ByVal iSpr As Integer, Optional ByRef blnByCustNo As Object = Nothing) As Boolean
        Dim sSql As String
        Dim l As Integer
        Dim sTable As String

        Try
            Pass = True
            sTable = "securitydetails"
            sSql = "update " & sTable & " set authorised=0,supervisor=" & iSpr
            Dim sWhere As String
            If IsNothing(blnByCustNo) = False Then
                sWhere = " where custno=" & pAcno_CustNo & " and code=" & iLmtNo_SecNo & " and custseclineno=" & pCustSecLineNo & " and branchcode=" & iBranchId
            Else
                sWhere = " where acno=" & pAcno_CustNo & " and limitno=" & iLmtNo_SecNo & " and branchcode=" & iBranchId
            End If

            ' New-account passes touch only rows with authorised=1, and modification passes only
            ' rows with authorised=2, so pending rows of the other kind keep their flag.
            Select Case AuthoId
                Case EnumClass.AuthoIDEnum.NewAcCustomer, EnumClass.AuthoIDEnum.NewAccount
                    sSql = sSql & sWhere & " and authorised=1"
                Case EnumClass.AuthoIDEnum.ModifyAcCustomer, EnumClass.AuthoIDEnum.ModifyAccount
                    sSql = sSql & sWhere & " and authorised=2"
                Case Else
                    ' Other AuthoIds (limit and customer security line passes) pass this key's rows only.
                    sSql = sSql & sWhere
            End Select

            l = ExecuteQuery(sSql, True, 180)
            Pass = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Undoes pending rows of the key for the branch. Rejected new entries get status 9 as well as
    ''' authorised 0, while rejected modifications only have their authorised=2 flag cleared.
    ''' </summary>
    Public Function Reject(ByRef AuthoId As EnumClass.AuthoIDEnum, ByVal iBranchId As Integer, ByVal pAcno_CustNo As Double, ByVal iLmtNo_SecNo As Short, ByVal iSpr As Integer, Optional ByRef blnByCustNo As Object = Nothing) As Boolean
        Try
            Dim sSql As String
            Dim sWhere As String
            Dim l As Integer
            sSql = ""
            If AuthoId = EnumClass.AuthoIDEnum.NewAccount Or AuthoId = EnumClass.AuthoIDEnum.NewAcCustomer Then
                sSql = "update securitydetails set authorised=0,supervisor=" & iSpr & ",status=9 where authorised=1"
            ElseIf AuthoId = EnumClass.AuthoIDEnum.ModifyAccount Or AuthoId = EnumClass.AuthoIDEnum.ModifyCustomer Or AuthoId = EnumClass.AuthoIDEnum.ModifyAcCustomer Or AuthoId = EnumClass.AuthoIDEnum.Modification Then
                sSql = "update securitydetails set authorised=0,supervisor=" & iSpr & " where authorised=2"
            End If
            sSql = sSql & " and branchcode=" & iBranchId
            ' In the customer form, the second number is matched against custseclineno rather than
            ' code as in Pass.
            If IsNothing(blnByCustNo) = False Then
                sWhere = " and custno=" & pAcno_CustNo & " and custseclineno=" & iLmtNo_SecNo
            Else
                sWhere = " and acno=" & pAcno_CustNo & " and limitno=" & iLmtNo_SecNo
            End If
            sSql = sSql & sWhere

            l = ExecuteQuery(sSql, True, 180)
            Reject = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the earliest stockrenewaldate among the account's rows, or an empty string when
    ''' there is none, so callers receive either a date or a String.
    ''' </summary>
    Public Function GetMinSecurityDate(ByVal dAcno As Double, ByVal lgBranchId As Integer) As Object
        Dim sSql As String
        Dim rs As DataTable
        Try

            ' Rows with status 9, the value Reject gives rejected new entries, are left out of the
            ' minimum.
            sSql = "select min(stockrenewaldate) from securitydetails where acno=" & dAcno & " and   " & GetIsNullForSQL() & "(status,0)<>9"
            rs = OpenDataTable(sSql, TableName, True)
            If rs.Rows.Count > 0 Then
                ' An aggregate query still returns one row when nothing matches, so a NULL here is
                ' what produces the empty-string result.
                If Not IsDBNull(rs.Rows(0).Item(0)) Then
                    GetMinSecurityDate = rs.Rows(0).Item(0)
                Else
                    GetMinSecurityDate = ""

                End If
                Exit Function
            End If
            GetMinSecurityDate = ""
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMinSecurityDate", gModuleName, True)

        End Try
    End Function

End Class
