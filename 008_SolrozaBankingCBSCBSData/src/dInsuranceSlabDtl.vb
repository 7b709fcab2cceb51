''' <summary>
''' Reads and saves insurance slab detail rows. Rows are found either by account, limit and security
''' serial or, when the caller sets a flag, by customer number, security code and security serial.
''' GetRecord and GetList build a WHERE clause from those keys against the live table or, when
''' IsDummy is set, the entry table; a query from the caller replaces the whole statement.
''' InsertUpdateRecord numbers newly added live rows before passing the table to the shared update
''' routine. GetNextSrNo supplies each starting number from the live table's current maximum. Any
''' failure is rethrown, wrapped by LANVOVEXError with the method and module name.
''' </summary>
Public Class dInsuranceSlabDtl
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsuranceSlabDtl"
    Protected Const TableName As String = "InsuranceSlabDtl"

    ''' <summary>
    ''' Every generated condition includes the slab serial, so this returns only the rows for one
    ''' slab.
    ''' </summary>
    Public Function GetRecord(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal intSlabSrNo As Short, ByRef IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim ds As DataTable
        Dim sCondn As String
        Dim blnIsNewCustSecLine As Boolean
        Dim strCondnColumn As String = ""
        Dim sFullQuery As String
        Dim strTable As String
        Try

            If IsNothing(IsNewCustSecLine) Then
                blnIsNewCustSecLine = False
            Else
                blnIsNewCustSecLine = CBool(IsNewCustSecLine)
            End If

            strTable = TableName
            ' IsDummy switches the query to the entry table, but the DataTable is still opened
            ' under the live table name.
            If (IsDummy = True) Then strTable = "InsuranceSlabDtlEntry"
            If IsNothing(sQuery) = True Then

                ' With Acno_CustNo 1001, LimitNo_SecId 2, SecuritySrNo 3 and slab 4, this gives "
                ' acno=1001 and limitno=2 and securitysrno=3 and serialno=4".
                sCondn = " acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId & " and securitysrno=" & SecuritySrNo & " and serialno=" & intSlabSrNo
                ' Only a flag that is passed and evaluates to True switches to the customer keys;
                ' an omitted or False flag keeps the account keys.
                If Not IsNothing(blnByCustNo) Then         'New Line
                    If blnByCustNo = True Then
                        If (blnByCustNo = True) Then
                            strCondnColumn = " securitycode="
                            sCondn = " custno=" & Acno_CustNo & " and " & strCondnColumn & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
                        End If
                        ' With the same values, the final customer-keyed condition is "
                        ' custno=1001 and  securitycode=2 and securitysrno=3 and serialno=4",
                        ' which narrows to one slab just as the account form does.
                        sCondn = " custno=" & Acno_CustNo & " and " & strCondnColumn & LimitNo_SecId & " and securitysrno=" & SecuritySrNo & " and serialno=" & intSlabSrNo
                    End If
                End If
                sFullQuery = dbHelper.GetSelectQuery(strTable) & " where " & sCondn
            Else
                ' A supplied query is run as is, ignoring every key argument and the IsDummy table
                ' choice.
                sFullQuery = CStr(sQuery)
            End If
            ds = OpenDataTable(sFullQuery, TableName, True)

            Return (ds)
        Catch ex As System.Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same keys as GetRecord without the slab serial, so it lists every slab under one
    ''' security line.
    ''' </summary>
    Public Function GetList(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal IsDummy As Boolean, Optional ByRef blnByCustNo As Object = Nothing, Optional ByRef IsNewCustSecLine As Object = Nothing, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim ds As DataTable
        Dim sCondn As String
        Dim sQueryFinal As String
        Dim strCondnColumn As String
        Dim strTable As String
        Dim blnIsNewCustSecLine As Boolean
        Try
            If IsNothing(IsNewCustSecLine) Then
                blnIsNewCustSecLine = False
            Else
                blnIsNewCustSecLine = CBool(IsNewCustSecLine)
            End If

            strTable = TableName
            If IsDummy = True Then
                strTable = "InsuranceSlabDtlEntry"
            End If

            If IsNothing(sQuery) = True Then
                sCondn = " acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
                If Not IsNothing(blnByCustNo) Then         'New Line
                    If blnByCustNo = True Then
                        strCondnColumn = " securitycode="
                        sCondn = " custno=" & Acno_CustNo & " and " & strCondnColumn & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
                    End If
                End If
                ' Unlike GetRecord, this selects only the serialno column instead of the full
                ' column list from dbHelper.
                sQueryFinal = "select serialno from " & strTable & " where " & sCondn
            Else
                sQueryFinal = CStr(sQuery)
            End If
            ds = OpenDataTable(sQueryFinal, TableName, True)

            Return (ds)
        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only added rows get a SerialNo, and only when IsDummy is False; all other rows keep the
    ''' SerialNo they already hold.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable, ByRef IsDummy As Boolean, Optional ByRef blnCstSecurityLine As Object = Nothing) As Boolean

        Dim i As Long
        Dim dblAcNo As Double
        Dim intLimitNo As Short
        Dim intSecuritySrNo As Short
        ' Per-call dictionary keyed by the joined key values, passed to NextNumberInSave for every
        ' added row; it is dropped when the call ends.
        Dim lastNo As New System.Collections.Generic.Dictionary(Of String, Integer)

        Try

            For i = 0 To rs.Rows.Count - 1
                If rs.Rows(CInt(i)).RowState = DataRowState.Added AndAlso IsDummy = False Then
                    ' The branch depends only on whether blnCstSecurityLine was passed, so even a
                    ' passed False selects the customer keys.
                    If IsNothing(blnCstSecurityLine) Then
                        dblAcNo = CDbl(rs.Rows(CInt(i)).Item("AcNo"))
                        intLimitNo = CShort(rs.Rows(CInt(i)).Item("LimitNo"))
                        intSecuritySrNo = CShort(rs.Rows(CInt(i)).Item("SecuritySrNo"))
                        ' The lambda passes the database lookup to NextNumberInSave with the
                        ' joined account, limit and security serial as the key, for example
                        ' "1001|2|3".
                        rs.Rows(CInt(i)).Item("SerialNo") = NextNumberInSave(lastNo, dblAcNo & "|" & intLimitNo & "|" & intSecuritySrNo, Function() GetNextSrNo(dblAcNo, intLimitNo, intSecuritySrNo, False))
                    Else
                        Dim r As DataRow = rs.Rows(CInt(i))
                        r.Item("SerialNo") = NextNumberInSave(lastNo, r.Item("CustNo") & "|" & r.Item("SecurityCode") & "|" & r.Item("SecuritySrNo"), Function() GetNextSrNo(CDbl(r.Item("CustNo")), CShort(r.Item("SecurityCode")), CShort(r.Item("SecuritySrNo")), True))
                    End If
                End If
            Next

            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Always reads the live table, never the entry table, and returns the current maximum plus one
    ''' for the given keys.
    ''' </summary>
    Private Function GetNextSrNo(ByVal Acno_CustNo As Double, ByVal LimitNo_SecId As Short, ByVal SecuritySrNo As Short, ByVal blnByCustNo As Boolean) As Short

        Dim rs As DataTable
        Dim strQuery As String

        Try
            If Not blnByCustNo Then
                strQuery = "select max(SerialNo)+ 1 as NewValue from InsuranceSlabDtl where acno=" & Acno_CustNo & " and limitno=" & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
            Else
                strQuery = "select max(SerialNo)+ 1 as NewValue from InsuranceSlabDtl where custno=" & Acno_CustNo & " and securitycode=" & LimitNo_SecId & " and securitysrno=" & SecuritySrNo
            End If

            rs = OpenDataTable(strQuery, TableName, True)

            If rs.Rows.Count > 0 Then
                ' Existing serials 1, 2 and 5 give 6; with no matching rows the maximum is NULL,
                ' so the result is 1; a value above 32767 makes CShort throw, and the catch
                ' rethrows it wrapped.
                GetNextSrNo = CShort(IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0)))
            Else : GetNextSrNo = 1
            End If

        Catch ex As System.Exception
            Throw LANVOVEXError(ex, "GetNextSrNo", gModuleName, True)
        Finally
            rs = Nothing
        End Try
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
End Class
