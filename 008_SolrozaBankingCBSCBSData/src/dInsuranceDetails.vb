' Reads and writes two kinds of rows: insurance entries keyed by account, limit number, security
' code and security serial number, and gold items in GoldBagMaster keyed by account, security, bag
' and serial number. Each method builds its SQL text from its arguments and hands it to helpers
' inherited from DataCommon: OpenDataTable for reads, UpdateDataTable for saving an edited table,
' and ExecuteQuery and ExecuteScalar for direct statements. The list queries leave out rows whose
' Status is 9, and a null Status counts as 0. To add a gold item, a caller can take a serial
' number from GetNextSrNo and pass it to InsertUpdateGoldBagRecord with mode 1.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS
Imports System
''' <summary>
''' Data access for insurance entries against a loan security and for gold items kept in bags. Every
''' query is built as SQL text from the arguments. Failures are wrapped by LANVOVEXError and
''' rethrown, so no method returns a value on error.
''' </summary>
Public Class dInsuranceDetails
    Inherits DataCommon
    ''' <summary>
    ''' Passed with each method's lMethName to LANVOVEXError, so a wrapped error names both the
    ''' class and the method that failed.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dInsuranceDetails"

    ''' <summary>
    ''' Used for dbHelper.GetSelectQuery and also as the table name given to OpenDataTable,
    ''' including in the gold bag query that reads GoldBagMaster.
    ''' </summary>
    Protected Const TableName As String = "InsuranceDetails"

    Public Sub New()
        Const lMethName As String = "New"
    End Sub

    ''' <summary>
    ''' With sQuery left as Nothing, the query matches all four key parts; for example Acno 1001,
    ''' limit 1, code 3 and serial 2 give "Where Acno=1001 And LimitNumber=1 And SecurityCode=3 And
    ''' SecuritySrNo=2". Any other sQuery is run as given and the four keys are ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short, ByVal pSecuritySrNo As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Const lMethName As String = "GetRecord"
        Dim sSql As String
        Try

            If IsNothing(sQuery) = True Then
                sSql = dbHelper.GetSelectQuery(TableName) & "  Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecurityCode=" & pSecurityCode & " And SecuritySrNo=" & pSecuritySrNo
            Else
                sSql = sQuery
            End If

            Return OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The table goes to UpdateDataTable as it is, and that call's result is returned, so whether
    ''' rows are inserted or updated depends on the rows' own state.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Const lMethName As String = "InsertUpdateRecord"
        Try
            Return UpdateDataTable(rs, True)


        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same filter as GetRecord without the serial number, so it returns every serial number under
    ''' one security except those with Status 9.
    ''' </summary>
    Public Function GetInsuranceList(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSecurityCode As Short) As DataTable
        Const lMethName As String = "GetInsuranceList"
        Dim sSql As String
        Try

            sSql = dbHelper.GetSelectQuery(TableName) & "  Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SecurityCode=" & pSecurityCode & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "


            Return OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    Public Function GetGoldBagDetail(ByVal acno As Long, ByVal securityNo As Integer, ByVal bagNo As Integer, ByVal srNo As Integer) As DataTable
        Const lMethName As String = "GetGoldBagDetail"
        Dim sSql As String
        Dim cultureinfo As System.Globalization.CultureInfo
        Dim lngId As String = ""
        Try
            cultureinfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' String.Concat with an empty string turns a Nothing culture name into an empty string
            ' before Trim runs; "en-US" becomes "EN-US" to match the UPPER(LangId) comparisons
            ' below.
            lngId = String.Concat(cultureinfo.TextInfo.CultureName, "").Trim().ToUpper()
            ' The item name comes from the BullionTypeMst row in the current UI culture and falls
            ' back to the EN-US description when there is none. The EN-US rows form the base, so
            ' every code that has an EN-US row is listed.
            sSql = "Select BranchCode,AcNo, SecurityNo,BagNo,SrNo,ItemCode,Qty,Weight,grossWeight,Status,B.Descr ItemName  " & _
                    "from GoldBagMaster g inner join " & _
                    "(SELECT b1.Code," & GetIsNullForSQL() & "(b2.dESCR,b1.descr) as descr,b1.BullionType " & _
                    "FROM BullionTypeMst b1 left outer join BullionTypeMst b2 on b1.Code = b2.Code and UPPER(b2.LangId)='" & lngId & "' where  UPPER(b1.LangId)='EN-US') B " & _
                    "on g.itemCode=B.Code  " & _
                    " Where Acno=" & acno & " And SecurityNo=" & securityNo & " And BagNo=" & bagNo & " and " & GetIsNullForSQL() & "(Status,0) <> 9 "
            ' A positive srNo narrows the result to one item, for example " and SrNo = 3"; a zero
            ' or negative srNo returns every item in the bag that is not Status 9.
            If srNo > 0 Then
                sSql = sSql & " and SrNo = " & srNo
            End If

            Return OpenDataTable(sSql, TableName, True)

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Mode 1 inserts a row; any other mode updates the row found by acno, security, bag and serial
    ''' number, and branchCode and opr are then not used. The insert lists its values by position,
    ''' so it depends on GoldBagMaster's column order. It writes a literal 0 in the second-to-last
    ''' position, and the status argument is used only by the update.
    ''' </summary>
    Public Function InsertUpdateGoldBagRecord(ByVal mode As Short, ByVal branchCode As Integer, ByVal acno As Long, ByVal securityNo As Integer, ByVal bagNo As Integer, ByVal srNo As Integer, ByVal itemCode As Short, ByVal Qty As Decimal, ByVal weight As Decimal, ByVal grossWeight As Decimal, ByVal opr As Integer, Optional ByVal status As Integer = 0) As Boolean
        Const lMethName As String = "InsertUpdateGoldBagRecord"
        Dim sSql As String = ""
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                If mode = 1 Then
                    sSql = "insert into GoldBagMaster values (" & branchCode & "," & acno & "," & securityNo & "," & bagNo & "," & srNo & "," & itemCode & "," & Qty & "," & weight & "," & opr & ",sysdate,0," & grossWeight & ")"
                Else
                    sSql = "Update GoldBagMaster set ItemCode=" & itemCode & ",Qty=" & Qty & ",Weight=" & weight & ",grossWeight=" & grossWeight & ",status=" & status & " where acno =" & acno & " and SecurityNo=" & securityNo & " and BagNo=" & bagNo & " and SrNo=" & srNo
                End If
            Else
                If mode = 1 Then
                    ' On databases other than Oracle, the time is appended without zero padding,
                    ' so 9:05:07 is written as "9:5:7" after the date string.
                    sSql = "insert into GoldBagMaster values (" & branchCode & "," & acno & "," & securityNo & "," & bagNo & "," & srNo & "," & itemCode & "," & Qty & "," & weight & "," & opr & ",'" & GetDateStringForSQL(Now.Date(), False) & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & "',0," & grossWeight & ")"
                Else
                    sSql = "Update GoldBagMaster set ItemCode=" & itemCode & ",Qty=" & Qty & ",Weight=" & weight & ",grossWeight=" & grossWeight & ",status=" & status & " where acno =" & acno & " and SecurityNo=" & securityNo & " and BagNo=" & bagNo & " and SrNo=" & srNo
                End If
            End If

            ' Returns True only when ExecuteQuery returns a non-zero value, so an update that
            ' matches no row returns False.
            Return ExecuteQuery(sSql, True, 180) <> 0

        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The null-to-0 wrapper makes an empty bag start at 1, and existing serials 1, 2 and 5 give 6.
    ''' There is no status filter, so serial numbers of Status 9 rows are still counted and are not
    ''' handed out again.
    ''' </summary>
    Public Function GetNextSrNo(ByVal acno As Long, ByVal securityNo As Integer, ByVal bagNo As Integer) As Integer
        Const lMethName As String = "GetNextSrNo"
        Try
            Return ExecuteScalar(" select " & GetIsNullForSQL() & "(Max(SrNo),0)+1 from GoldBagMaster where acno=" & acno & " and securityno=" & securityNo & " and bagno=" & bagNo, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists rows in the branch whose supervisor is null or 0. Accounts supplies the name and users
    ''' supplies the operator's Alphacode. These are inner joins, so a row with no matching account
    ''' or user is dropped.
    ''' </summary>
    Public Function GetUnAuthoInsuranceList(ByVal pBranchcdoe As Integer) As DataTable
        Const lMethName As String = "GetUnAuthoInsuranceList"
        Dim sSql As String
        Try

            sSql = "select i.Acno,a.Name,i.LimitNumber,i.SecurityCode,i.SecuritySrNo,PolicyNo,i.operator,u.Alphacode from  insurancedetails i,Accounts a,users u where i.acno=a.acno and " & GetIsNullForSQL() & "(i.supervisor,0)=0 and i.operator=u.code and i.branchcode =  " & pBranchcdoe

            Return OpenDataTable(sSql, TableName, True)
        Catch expErr As Exception
            Throw LANVOVEXError(expErr, lMethName, gModuleName, True)
        End Try
    End Function
End Class
