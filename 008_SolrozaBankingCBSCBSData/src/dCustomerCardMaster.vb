' Manages customer cards in CustomerCardMaster, where each card is keyed by CustNo plus a Code
' that is numbered within that customer. It checks card numbers for duplicates, fetches a card,
' saves new cards with per-customer codes, and lists unauthorised cards for a branch. When the
' branch requires it, that list is limited to the user department of the supervisor pSpr. Failures
' are wrapped with LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.BaseClasses
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dCustomerCardMaster : Inherits DataCommon
    Private Const TableName As String = "CustomerCardMaster"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerCardMaster"

    ''' <summary>
    ''' The match ignores case because both sides are upper-cased, and single quotes are doubled. An
    ''' empty or null count leaves the function through Exit Function with its default of False.
    ''' </summary>
    Public Function CheckDuplicateCardNumber(ByVal pCardNumber As String) As Boolean

        Dim strSql As String
        Dim dt As New DataTable

        Try
            strSql = "Select Count(*) From CustomerCardMaster Where UPPER(CardNumber)='" & pCardNumber.ToUpper.Replace("'", "''") & "'"
            dt = OpenDataTable(strSql, TableName, True)

            If dt.Rows.Count = 0 Then
                Exit Function
            End If

            If dt.Rows(0).IsNull(0) Then
                Exit Function
            End If

            If Val(dt.Rows(0)(0) & "") > 0 Then
                Return True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateCardNumber", gModuleName, True)
        Finally
            dt = Nothing
        End Try

    End Function
    ''' <summary>
    ''' If the caller passes a blank sQuery, the query is built from lgCustNo and intCode and
    ''' written back through the ByRef parameter. A non-blank sQuery is run as given and the other
    ''' arguments are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal lgCustNo As Integer, ByVal intCode As Int16, Optional ByRef sQuery As String = "") As DataTable
        Try

            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery(TableName) & " where custno=" & lgCustNo & " and code=" & CInt(intCode)
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            ' One dictionary keyed by customer number is shared by every added row in this call.
            ' Each row passes NextNumberInSave its own customer and a deferred call to
            ' GetNextCardCode. Because lgRowCustNo is declared inside the loop, each lambda
            ' captures that row's value.
            Dim dicNextCode As New System.Collections.Generic.Dictionary(Of Integer, Integer)
            For Each dw As DataRow In dt.Rows
                If dw.RowState = DataRowState.Added Then
                    Dim lgRowCustNo As Integer = CInt(dw("CustNo"))
                    dw("Code") = NextNumberInSave(dicNextCode, lgRowCustNo, Function() GetNextCardCode(lgRowCustNo))
                End If
            Next

            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Returns the highest Code for the customer plus 1. For codes 1, 2 and 5 it returns 6. With no
    ''' cards, max is null, Val of the empty string gives 0, and the result is 1.
    ''' </summary>
    Public Function GetNextCardCode(ByVal lgCustNo As Integer) As Integer
        Dim dtCode As New DataTable
        Try

            dtCode = OpenDataTable("select max(code) as NewValue from CustomerCardMaster where CustNo=" & lgCustNo, "", True)

            If dtCode.Rows.Count = 0 Then
                Return 1
            Else
                Return CInt(Val(dtCode.Rows(0)(0) & "") + 1)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCardCode", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only when the branch's UserDeptWiseAutho is 1 is the supervisor's department looked up. A
    ''' department of 0, or no matching user (CInt of Nothing gives 0), returns an empty table;
    ''' otherwise only cards entered by users of that department are listed. A null setting applies
    ''' no department filter.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim strSQL As String = ""
        Dim dt As New DataTable
        Dim dBranches As New dBranchMaster
        Dim lngUserDeptCode As Integer
        Dim strUserDeptConition As String = ""
        Try
            dt = dBranches.GetRecord(lgBranchId, Nothing)

            If Not IsDBNull(dt.Rows(0)("UserDeptWiseAutho")) Then
                If dt.Rows(0)("UserDeptWiseAutho") = 1 Then
                    lngUserDeptCode = CInt(ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True))

                    If lngUserDeptCode > 0 Then
                        strUserDeptConition = " and u.userdeptcode=" & lngUserDeptCode & " "
                    Else
                        Return New DataTable
                    End If
                End If
            End If

            ' Both dialects return the same columns: a cardnature of 1 shows 'Credit' and anything
            ' else 'Debit', and a banktype of 1 shows 'Own Bank' and anything else 'Other Bank'.
            ' The inner join on users drops cards whose Operator has no user row.
            If DBType = DataBaseTypeEnum.SQLSERVER Then
                strSQL = "select cm.custno,cm.code,c.name, cdnat=case cm.cardnature when 1 then 'Credit' else 'Debit' end, " & _
                        "bknat=case cm.banktype when 1 then 'Own Bank' else 'Other Bank' end, " & _
                        "u.alphacode,u.code " & _
                        "from customer c,customercardmaster cm,users u " & _
                        "where u.code = cm.Operator and cm.custno = c.Code " & _
                        "and cm.authorised=0 " & _
                        "and Isnull(cm.status,0)<>9 " & _
                        "and cm.branchcode=" & lgBranchId & strUserDeptConition & _
                        " order by cm.custno"


            ElseIf DBType = DataBaseTypeEnum.Oracle Then
                strSQL = "select cm.custno,cm.code,c.name, decode(cm.cardnature,1,'Credit','Debit') As cdnat, decode(cm.banktype,1,'Own Bank','Other Bank') As bknat, " & _
                            "u.alphacode,u.code " & _
                            "from customer c,customercardmaster cm,users u " & _
                            "where u.code = cm.Operator and cm.custno = c.Code " & _
                            "and cm.authorised=0 " & _
                            "and nvl(cm.status,0)<>9 " & _
                            "and cm.branchcode=" & lgBranchId & strUserDeptConition & _
                            " order by cm.custno"
            End If

            Return OpenDataTable(strSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

End Class
