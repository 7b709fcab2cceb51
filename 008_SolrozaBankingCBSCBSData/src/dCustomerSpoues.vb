' Reads, numbers and lists customer spouse and relation rows. Added rows get their SpouseCode from
' the highest SpouseCode in the whole table plus one, so codes do not restart at 1 for each
' customer. The authorisation list joins customer and users and looks up relation and occupation
' descriptions in the current UI language. ChkExistRel reports whether a relation that may appear
' only once is already recorded for the customer.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.Text
Imports System.Data.OracleClient
Imports System.Globalization

Public Class dCustomerSpoues
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerSpouse"
    Protected Const TableName As String = "CustomerSpouse"
    Public Function GetRecord(ByVal lgCustNo As Int32, ByVal intSpouseCd As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strSQL As String
            ' A non-blank sQuery replaces the default filter on custno and spousecode entirely.
            If sQuery.Trim = "" Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where custno=" & lgCustNo & " and spousecode=" & intSpouseCd
            Else
                strSQL = sQuery
            End If
            GetRecord = OpenDataTable(strSQL, dt, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim intNewValue As Integer
            Dim dr As DataRow

            ' Example: if the highest existing SpouseCode is 7, two added rows become 8 and 9, and
            ' existing rows keep their codes.
            intNewValue = GetNextSpouseValue(TableName)

            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("SpouseCode") = intNewValue
                    intNewValue = intNewValue + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Function GetNextSpouseValue(ByRef strTableName As String) As Integer
        Dim dTable As New DataTable
        Try
            ' Max over an empty table gives null, which the next lines turn into 1; Val parses the
            ' returned number from its string form.
            dTable = OpenDataTable("select max(SpouseCode)+ 1 as NewValue from " & strTableName, dTable, TableName)
            If dTable.Rows.Count <> 0 Then
                GetNextSpouseValue = IIf(IsDBNull(dTable.Rows(0).Item(0)), 1, Val(dTable.Rows(0).Item(0).ToString))
            Else
                GetNextSpouseValue = 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSpouseValue", gModuleName)
        End Try
    End Function

    Public Function GetListForAuthorisation(ByVal lgBranchId As Integer) As DataTable
        Dim sbQueryStr As New StringBuilder
        Dim strLangCode As String = "", oCulture As CultureInfo
        Try
            oCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            ' The UI culture name (for example en-US) is matched against langid. A relation or
            ' occupation with no row for that language yields a null description, but the spouse
            ' row is still listed.
            strLangCode = oCulture.TextInfo.CultureName

            ' Only rows with authorised exactly 0 are listed, and a null status is treated as 0,
            ' so only status 9 is left out. The inner join on users also drops rows whose operator
            ' has no users row.
            sbQueryStr.Append("select cs.custno,c.name,cs.spousecode,cs.spousename,(select descr from relation where code=cs.relation and langid='" & strLangCode & "') as reldesc, " & _
                              "cs.dateofbirth,(select descr from occupation where code=cs.occupation and langid='" & strLangCode & "')  as occdesc, u.alphacode,cs.operator from customerspouse cs,customer c,users u " & _
                              " where cs.custno=c.code and u.code=cs.operator  and cs.authorised=0 and cs.branchcode=" & lgBranchId & _
                              " and " & GetIsNullForSQL() & "(cs.status,0)<>9 order by cs.custno,cs.spousecode")

            GetListForAuthorisation = OpenDataTable(sbQueryStr.ToString, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        Finally
            sbQueryStr = Nothing
            oCulture = Nothing
        End Try
    End Function

    Public Function ChkExistRel(ByVal CustNo As Int64, ByVal CustId As Int64, ByVal ReL As Integer) As Boolean
        Try
            ' True only when the customer already has a spouse row with this relation and that
            ' relation has multiplerelation = 0; relations that allow several entries always give
            ' False.
            Dim strSQL As String = " select cs.custno " & _
                                   " from customerspouse cs, relation r " & _
                                   " where cs.relation = r.code" & _
                                   " And r.multiplerelation = 0 " & _
                                   " and cs.custno = " & CustNo & " and cs.relation = " & ReL
            Dim dt As DataTable
            dt = OpenDataTable(strSQL, TableName)
            If dt.Rows.Count > 0 Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try
    End Function

    Public Function GetNextSpCode() As Integer
        Dim dt As New DataTable

        Try
            ' Unlike GetNextSpouseValue, null is handled in the SQL itself, so an empty table
            ' gives 1 directly.
            Dim strSQL As String = "Select " & GetIsNullForSQL() & "(Max(spousecode),0)+1 As AutoNo From " & TableName & " "
            dt = OpenDataTable(strSQL, TableName)
            GetNextSpCode = dt.Rows(0).Item(0)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon")
        Finally
            dt = Nothing
        End Try
    End Function

End Class
