' Reads and saves guarantee-type control rows in the GuaranteeCtrl table by building SQL text and
' passing it to the inherited OpenDataTable and UpdateDataTable helpers. GetRecord fetches one
' type and can narrow it by status through two separate enum arguments, and when both are given
' both filters are appended. GetList returns a joined summary of non-deleted types together with
' their bank guarantee commission charge. Any failure is rethrown through LANVOVEXError with the
' method and module names.
Imports System.Text
Imports Solroza.Banking.CBS.Enums
Public Class dGuaranteeCtrl
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dGuaranteeCtrl"

    Protected Const TableName As String = "GuaranteeCtrl"

    'Function to Get A record from GuaranteeCtrl
    'Input Parameter : pStrGuarenteeType 
    'Output Parameter : Datatable
    Public Function GetRecord(ByVal pStrGuarenteeType As String, Optional ByRef pGetCondition As EnumClass.GetRecordConditionEnum = Nothing, Optional ByRef pGetRecReason As EnumClass.GetRecordReasonEnum = Nothing, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable

        Dim sSql As New StringBuilder

        Try
            ' A caller's own query is used as is, but the status filters below still begin with "
            ' and ", so that query must already end inside a WHERE clause.
            If sQuery.Trim = "" Then
                ' Both sides are uppercased so the match ignores case, and single quotes are
                ' doubled so a type containing an apostrophe stays one SQL literal.
                sSql.Append(dbHelper.GetSelectQuery(TableName) & " where UPPER(GuaranteeType) = '" & pStrGuarenteeType.ToUpper.Replace("'", "''") & "' ")
            Else
                sSql.Append(sQuery)
            End If
            ' At most one branch of this chain applies; status 9 is what the deleted-records
            ' option selects, and a null status counts as 0.
            If pGetCondition = EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                sSql.Append(" and " & GetIsNullForSQL() & "(Status,0) = 2 ")
            ElseIf pGetCondition = EnumClass.GetRecordConditionEnum.Only_Authorised Then
                sSql.Append(" and " & GetIsNullForSQL() & "(Status,0) <> 9 ")
            ElseIf pGetCondition = EnumClass.GetRecordConditionEnum.CheckAuthorised Then
                sSql.Append(" and " & GetIsNullForSQL() & "(Status,0) = 1 ")
            ElseIf pGetCondition = EnumClass.GetRecordConditionEnum.New_OR_NotAuthorised Then
                sSql.Append(" and ( status is null or  Status = 0 or status = 2) ")
            ElseIf pGetCondition = EnumClass.GetRecordConditionEnum.Only_Deleted_Records Then
                sSql.Append(" and (" & GetIsNullForSQL() & "(status,0) =9) ")
            End If

            ' This filter is added on top of the one above, so passing both arguments ANDs two
            ' status conditions; for example Only_Authorised with reason Modified gives status not
            ' 9 and status 2.
            If pGetRecReason = EnumClass.GetRecordReasonEnum.NotAuthorised Then
                sSql.Append(" and (" & GetIsNullForSQL() & "(status,0) = 1) ")
            ElseIf pGetRecReason = EnumClass.GetRecordReasonEnum.Authorised Or pGetRecReason = EnumClass.GetRecordReasonEnum.Modified Then
                sSql.Append(" and (" & GetIsNullForSQL() & "(status,0) =2) ")
            ElseIf pGetRecReason = EnumClass.GetRecordReasonEnum.New_ Or pGetRecReason = EnumClass.GetRecordReasonEnum.None Then
                sSql.Append(" and ( status is null or " & GetIsNullForSQL() & "(status,0) =0) ")
            End If

            Return OpenDataTable(sSql.ToString, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    'Function to InsertUpdate A record 
    'Input Parameter : Datatable
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean


        Try
            ' The outcome is whatever UpdateDataTable reports for the rows the caller has added or
            ' changed.
            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' The default is CheckAuthorised, so a call with no argument lists only rows whose status is
    ''' 1.
    ''' </summary>
    Public Function GetList(Optional ByVal pGetCondition As EnumClass.GetRecordConditionEnum = EnumClass.GetRecordConditionEnum.CheckAuthorised) As DataTable
        Dim dt As New DataTable
        Dim sSelect As String
        Dim sSql As String
        Try
            sSelect = " distinct a.GuaranteeType,a.Description, " & _
                        " b.alphacode as operator , " & _
                        " e.Description as ChargeDesc,a.CurrencyCode "

            ' DISTINCT collapses duplicates from the joins. The outer join to users swaps the
            ' operator code for its alphacode and keeps types with no matching user, with a null
            ' operator. The comma joins keep only types whose commission pattern and subpattern
            ' match a bank guarantee commission charge row.
            sSql = " Select " & sSelect & _
                    " from GuaranteeCtrl a left outer join users b " & _
                    " on a.operator = b.code,BrGradeAcTypeCharges d, ChargesSubPattern e " & _
                    " where " & GetIsNullForSQL() & "(a.status,0) <> 9  " & _
                    " and  d.chargesno = " & Enums.EnumCharges.ChargesEnum.chgBankGuaranteeCommission & _
                    " and a.Commpatternno = d.PatternNo and d.patternno = e.patternno and a.Commsubpatternno = e.subpatternno "
            ' Any other value adds no status filter beyond the exclusion of status 9 above.
            If pGetCondition = EnumClass.GetRecordConditionEnum.New_OR_NotAuthorised Then
                sSql &= " And (a.status is null or a.status = 0 or a.status = 2)"
            ElseIf pGetCondition = EnumClass.GetRecordConditionEnum.CheckAuthorised Then
                sSql &= " And (a.status = 1)"
            ElseIf pGetCondition = EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                sSql &= " And (a.status = 2)"
            End If
            dt = OpenDataTable(sSql, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
