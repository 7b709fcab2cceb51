' Finds which KYC fields marked mandatory for a customer base type are empty for one customer, and
' also reads and saves CustomerDefaultPara rows for a base type. The check first loads the
' mandatory field list from CustomerKYCPara joined to TableAndFieldNames. It then groups the field
' names by their table, queries each of the three supported tables once for the customer, and
' collects the descriptions of fields that are null or blank. The result is one comma-separated
' list of descriptions.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Public Class dCustomerDefaultPara
   Inherits DataCommon

    '=========================================================================================================
    'Indent Level : 1
    'Is Major : Y
    'Note : This class is used for to mark KYC Parameters as Mandatory for selected Customer Base Type of Customer

    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerDefaultPara"
    Const TableName As String = "CustomerDefaultPara"

    ''' <summary>
    ''' Returns the CustomerDefaultPara rows whose CustBaseType matches pCustBaseType.
    ''' </summary>
    Public Function GetRecord(ByVal pCustBaseType As Short) As DataTable
        'Indent Level : 1
        'Note : This function gets the Records 
        'Arguments : Parameters are Customer base type
        'Created On : 01-03-2012
        Dim strSql As String

        Try
            strSql = dbHelper.GetSelectQuery(TableName) & " where CustBaseType = " & pCustBaseType

            Return OpenDataTable(strSql, TableName, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' No key value is filled in here, so the rows are passed to UpdateDataTable exactly as the
    ''' caller left them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        'Indent Level : 1
        'Note : This function Insert/Update  the Records 
        'Arguments : Parameters are DataTable
        'Created On : 01-03-2012

        Try
            Return UpdateDataTable(dt, True)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the descriptions of missing mandatory fields, separated by commas with no trailing
    ''' comma. Example: if NAME and RESCITY are mandatory Customer fields and RESCITY is blank, the
    ''' result holds only RESCITY's description. An empty string means every mandatory field was
    ''' filled or none is configured.
    ''' </summary>
    Public Function CheckCustomerKYCParameters(ByVal pCustBaseType As Short, pCustNo As Integer) As String

        Dim dtKYCParameters As DataTable
        Dim dtCust As DataTable
        Dim dtKycDet As DataTable
        Dim dtAddInfo As DataTable

        Dim dr() As DataRow
        Dim sbfCust As New StringBuilder
        Dim sbfKycDet As New StringBuilder
        Dim sbfAddInfo As New StringBuilder
        Dim sbfMessage As New StringBuilder

        Try

            ' The two branches differ only in the null function. Both prefer the base type's own
            ' FieldDescr and fall back to the general description from TableAndFieldNames.
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                dtKYCParameters = OpenDataTable("select c.TableCode,C.FieldCode,t.TableName,t.FieldName,nvl(c.FieldDescr,t.FieldDescription) as FieldDescription " & _
                                            "from CustomerKYCPara c, " & _
                                            " TableAndFieldNames  t where c.TableCode=t.TableNumber and c.FieldCode=t.FieldNumber and " & _
                                            "c.Mandatary=1 and c.CustBaseType=" & pCustBaseType, "", True)
            Else
                dtKYCParameters = OpenDataTable("select c.TableCode,C.FieldCode,t.TableName,t.FieldName,isnull(c.FieldDescr,t.FieldDescription) as FieldDescription " & _
                                            "from CustomerKYCPara c, " & _
                                            " TableAndFieldNames  t where c.TableCode=t.TableNumber and c.FieldCode=t.FieldNumber and " & _
                                            "c.Mandatary=1 and c.CustBaseType=" & pCustBaseType, "", True)
            End If

            Dim drRow As DataRow
            ' Field names are sorted into one comma-ended list per table. The table name is
            ' upper-cased so any casing matches, and fields of any other table are never checked.
            For Each drRow In dtKYCParameters.Rows

                Select Case drRow.Item("TableName").ToString.ToUpper
                    Case "CUSTOMER"
                        sbfCust.Append(drRow.Item("FieldName").ToString & ",")
                    Case "KYCDETAILS"
                        sbfKycDet.Append(drRow.Item("FieldName").ToString & ",")
                    Case "CUSTADDITIONALINFO"
                        sbfAddInfo.Append(drRow.Item("FieldName").ToString & ",")
                End Select
            Next

            ' Example: the list "NAME,RESCITY," is trimmed into "Select NAME,RESCITY From Customer
            ' where code=...", so all mandatory Customer fields come back in one query.
            If sbfCust.ToString.Length > 0 Then
                dtCust = OpenDataTable("Select " & sbfCust.ToString.TrimEnd(",".ToCharArray) & " From Customer where code=" & pCustNo, "", True)

                ' When the customer row is missing, no Customer field is reported, whereas the two
                ' tables below report every field when their row is missing.
                If dtCust.Rows.Count > 0 Then
                    Dim dtColumn As DataColumn
                    For Each dtColumn In dtCust.Columns
                        If IsDBNull(dtCust.Rows(0).Item(dtColumn.ColumnName)) OrElse dtCust.Rows(0).Item(dtColumn.ColumnName).ToString.Trim = "" Then
                            ' Looks up the parameter row whose FieldName equals the returned
                            ' column name to get its description. The code takes the first match
                            ' and expects one to exist.
                            dr = dtKYCParameters.Select("TableName='Customer' and FieldName='" & dtColumn.ColumnName & "'")
                            sbfMessage.Append(dr(0).Item("FieldDescription").ToString.Trim & ",")
                        End If
                    Next
                End If
            End If

            If sbfKycDet.ToString.Length > 0 Then
                dtKycDet = OpenDataTable("Select " & sbfKycDet.ToString.TrimEnd(",".ToCharArray) & " From KYCDETAILS where code=" & pCustNo, "", True)

                Dim dtColumn As DataColumn

                For Each dtColumn In dtKycDet.Columns
                    ' A missing KYCDETAILS row makes every listed field count as missing, so a
                    ' customer with no KYC record gets all of them reported.
                    If dtKycDet.Rows.Count = 0 OrElse IsDBNull(dtKycDet.Rows(0).Item(dtColumn.ColumnName)) OrElse dtKycDet.Rows(0).Item(dtColumn.ColumnName).ToString.Trim = "" Then
                        dr = dtKYCParameters.Select("TableName='KYCDETAILS' and FieldName='" & dtColumn.ColumnName & "'")
                        sbfMessage.Append(dr(0).Item("FieldDescription").ToString.Trim & ",")
                    End If
                Next
            End If

            If sbfAddInfo.ToString.Length > 0 Then
                ' The select list still gives the result its columns when no row matches, so each
                ' listed field is reported when the customer has no CUSTADDITIONALINFO row.
                dtAddInfo = OpenDataTable("Select " & sbfAddInfo.ToString.TrimEnd(",".ToCharArray) & " From CUSTADDITIONALINFO where code=" & pCustNo, "", True)

                Dim dtColumn As DataColumn
                For Each dtColumn In dtAddInfo.Columns
                    If dtAddInfo.Rows.Count = 0 OrElse IsDBNull(dtAddInfo.Rows(0).Item(dtColumn.ColumnName)) OrElse dtAddInfo.Rows(0).Item(dtColumn.ColumnName).ToString.Trim = "" Then
                        dr = dtKYCParameters.Select("TableName='CUSTADDITIONALINFO' and FieldName='" & dtColumn.ColumnName & "'")
                        sbfMessage.Append(dr(0).Item("FieldDescription").ToString.Trim & ",")
                    End If
                Next
            End If
            ' Drops the trailing comma; when nothing was appended this returns an empty string.
            Return sbfMessage.ToString.TrimEnd(",".ToCharArray)

        Catch excp As Exception
            Throw LANVOVEXError(excp, "CheckCustomerKYCParameters", gModuleName, True)

        Finally
            ' Each table is released only if it was loaded. A table whose field list was empty, or
            ' whose query failed, leaves its variable Nothing.
            If dtKYCParameters IsNot Nothing Then
                dtKYCParameters.Rows.Clear()
                dtKYCParameters.Clear()
                dtKYCParameters.Dispose()
                dtKYCParameters = Nothing
            End If
            If dtCust IsNot Nothing Then
                dtCust.Rows.Clear()
                dtCust.Clear()
                dtCust.Dispose()
                dtCust = Nothing
            End If
            If dtKycDet IsNot Nothing Then
                dtKycDet.Rows.Clear()
                dtKycDet.Clear()
                dtKycDet.Dispose()
                dtKycDet = Nothing
            End If
            If dtAddInfo IsNot Nothing Then
                dtAddInfo.Rows.Clear()
                dtAddInfo.Clear()
                dtAddInfo.Dispose()
                dtAddInfo = Nothing
            End If

            sbfCust.Length = 0
            sbfKycDet.Length = 0
            sbfAddInfo.Length = 0
        End Try
    End Function
End Class
