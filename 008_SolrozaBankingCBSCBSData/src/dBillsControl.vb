' Turns bill-type lookups into SQL text by concatenating parameters into WHERE clauses, runs that
' text through the inherited OpenDataTable and returns the resulting DataTables; saves go through
' the inherited UpdateDataTable. Nothing is kept between calls beyond the two constants.
' InsertUpdateRecord and fGetHOAdvGLAc branch on the inherited dbType to choose between SQL Server
' and Oracle key generation or row-limit syntax. The list methods narrow rows by groups of
' BILLSCTRLTYPE base types picked from EnBillsModule values, by ControlType, or by fixed
' CallingCode lists. fCheckFieldValues maps an enum value to one column and reads that column back
' as a number. No method here opens a transaction.
Imports System.Data
Imports System.Transactions
Imports System.data.oracleClient
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Data access for the BillsControl table, with one row per bill type keyed by Code. Every method
''' rethrows failures through LANVOVEXError with its own name and this module's name.
''' </summary>
Public Class dBillsControl
    Inherits DataCommon

    Private Const TableName As String = "BillsControl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dBillsControl"

    ''' <summary>
    ''' Returns the BillsControl rows for one Code. Because sQuery is ByRef, a blank value comes
    ''' back holding the generated SQL, while a non-blank value is run as given and pBillCtrlType is
    ''' then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pBillCtrlType As Int16, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' For pBillCtrlType 5 this appends where Code = 5 to the select text
                ' GetSelectQuery produces for the table.
                sQuery = GetSelectQuery(TableName) & " where Code = " & pBillCtrlType
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the BillsControl rows with the given BaseType and CallingCode, with CallingCode
    ''' matched regardless of case. A non-blank sQuery replaces the built query, and since sQuery is
    ''' ByVal here the caller never sees the generated SQL.
    ''' </summary>
    Public Function GetRecForBaseAndCallingCode(ByVal pBaseType As Int16, _
    ByVal pCallingCode As String, Optional ByVal sQuery As String = "") As DataTable

        Try
            If sQuery.Trim = "" Then
                ' Both sides are upper-cased and single quotes are doubled, so a calling code of
                ' o'b becomes the literal 'O''B' instead of closing the string early.
                sQuery = GetSelectQuery(TableName) & " where BaseType = " & pBaseType & " and UPPER(CallingCode) = '" & pCallingCode.ToUpper.Replace("'", "''") & "'"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecForBaseAndCallingCode", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Saves the table through UpdateDataTable after giving the first row a Code where the database
    ''' type calls for it. Only Rows(0) is given a key here; any other rows are saved with whatever
    ''' Code they already hold.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            ' An empty table skips key assignment and goes straight to UpdateDataTable.
            If dt.Rows.Count <> 0 Then
                Select Case dbType
                    Case EnumClass.DataBaseTypeEnum.SQLSERVER
                        ' On SQL Server, Rows(0) gets the next Code from GetNextAutoNo without any
                        ' check of its current value.
                        dt.Rows(0)("code") = GetNextAutoNo(TableName, "code")
                    Case EnumClass.DataBaseTypeEnum.Oracle
                        If dbType = EnumClass.DataBaseTypeEnum.Oracle Then
                            ' On Oracle a Code is drawn from the SEQ_BillsControl sequence only
                            ' when the first row is not deleted and its Code is still DBNull, so
                            ' rows that already carry a code keep it. The deleted check comes
                            ' first because reading a field of a deleted DataRow throws.
                            If dt.Rows(0).RowState <> DataRowState.Deleted Then
                                If IsDBNull(dt.Rows(0)("code")) Then
                                    dt.Rows(0)("code") = GetNextSequenceValue("SEQ_BillsControl")
                                End If
                            End If
                        End If
                End Select
            End If
            ' The table is saved whether or not a key was assigned; for database types other than
            ' the two handled above, no key is assigned.
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists BaseType, or CallingCode, BaseType and Code when intListOpt is
    ''' Show_Both_Name_And_Code, narrowed by bill module and by ControlType. A pBillModuleType of
    ''' All, or any module not matched below, adds no module filter.
    ''' </summary>
    Public Function fGetBaseTypeList(ByRef intListOpt As EnumClass.myListOptions, Optional ByVal pBillModuleType As EnumClass.EnBillsModule = EnBillsModule.All, Optional ByVal pControlType As Int16 = 0) As DataTable
        Try
            Dim sQuery As String
            If intListOpt = EnumClass.myListOptions.Show_Both_Name_And_Code Then
                sQuery = " Select CallingCode,BaseType,code from Billscontrol "
            Else
                sQuery = " Select BaseType from Billscontrol "
            End If
            ' Each module maps to a fixed set of BILLSCTRLTYPE values; Cheque_Handling, for
            ' example, keeps only rows whose basetype is COMM, DD or MT.
            If pBillModuleType = EnBillsModule.Cheque_Handling Then
                sQuery = sQuery & " where  basetype in(" & BILLSCTRLTYPE.COMM & "," & BILLSCTRLTYPE.DD & "," & BILLSCTRLTYPE.MT & ") "
            ElseIf pBillModuleType = EnBillsModule.OBDC Then
                sQuery = sQuery & " where  basetype in(" & BILLSCTRLTYPE.OCC & "," & BILLSCTRLTYPE.LCP & "," & BILLSCTRLTYPE.OBC & ") "
            ElseIf pBillModuleType = EnBillsModule.Remittance Then
                sQuery = sQuery & " where basetype  in (" & BILLSCTRLTYPE.HomeCurrChequeRemittance & ")"
            ElseIf pBillModuleType = EnBillsModule.ICCandIBC Then
                sQuery = sQuery & " where basetype in (" & BILLSCTRLTYPE.ICC & "," & BILLSCTRLTYPE.IBC & ")"
            End If
            ' InStr looks for the lowercase where written by the module branches, to decide
            ' whether to join with and or open with where. Cheque_Handling with pControlType 3
            ' gives where basetype in(COMM,DD,MT) and controltype = 3, while All with 3 gives
            ' where controltype = 3.
            If pControlType > 0 And InStr(sQuery, "where") > 0 Then
                sQuery = sQuery & " and controltype = " & pControlType
            ElseIf pControlType > 0 Then
                sQuery = sQuery & " where controltype = " & pControlType
            ElseIf pControlType = -1 Then
                If InStr(sQuery, "where") > 0 Then
                    sQuery = sQuery & " and (controltype is null or controltype=0) "
                Else
                    sQuery = sQuery & " where (controltype is null or controltype=0) "
                End If
            End If
            ' Only the CallingCode, BaseType and Code listing is sorted by code; the BaseType-only
            ' list comes back in database order.
            If intListOpt = EnumClass.myListOptions.Show_Both_Name_And_Code Then
                sQuery = sQuery & " order by code "
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseTypeList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Works like fGetBaseTypeList, but pStrBillModuleType is a comma-separated list of
    ''' EnBillsModule numbers whose BaseType sets are joined with or, and there is no ControlType
    ''' filter. The result is always ordered by Code.
    ''' </summary>
    Public Function fGetBaseTypeListForMultipleBT(ByRef intListOpt As EnumClass.myListOptions, ByVal pStrBillModuleType As String) As DataTable
        Dim i, intUbound As Int32
        Dim vcArrayStringSplit() As String
        Dim sQuery, strTempBaseType As String
        strTempBaseType = ""
        Try
            ' A string with no comma splits into one element, so a single module also works. Each
            ' element is compared with the enum values through VB's implicit string-to-number
            ' conversion, so a non-numeric element raises a conversion error that is rethrown
            ' below.
            vcArrayStringSplit = Split(pStrBillModuleType, ",")
            intUbound = vcArrayStringSplit.GetUpperBound(0)
            If intListOpt = EnumClass.myListOptions.Show_Both_Name_And_Code Then
                sQuery = " Select CallingCode,BaseType,code from Billscontrol "
            Else
                sQuery = " Select BaseType from Billscontrol "
            End If
            For i = 0 To intUbound
                ' The first element opens the where clause and each later element adds its set
                ' with or; for example, Cheque_Handling then OBDC gives where basetype
                ' in(COMM,DD,MT) or basetype in(OCC,LCP,OBC).
                If i = 0 Then
                    strTempBaseType = vcArrayStringSplit(intUbound)
                    If vcArrayStringSplit(i) = EnumClass.EnBillsModule.Cheque_Handling Then
                        sQuery = sQuery & " where  basetype in(" & BILLSCTRLTYPE.COMM & "," & BILLSCTRLTYPE.DD & "," & BILLSCTRLTYPE.MT & ") "
                    ElseIf vcArrayStringSplit(i) = EnumClass.EnBillsModule.OBDC Then
                        sQuery = sQuery & " where  basetype in(" & BILLSCTRLTYPE.OCC & "," & BILLSCTRLTYPE.LCP & "," & BILLSCTRLTYPE.OBC & ") "
                    ElseIf vcArrayStringSplit(i) = EnumClass.EnBillsModule.Remittance Then
                        sQuery = sQuery & " where basetype  in (" & BILLSCTRLTYPE.HomeCurrChequeRemittance & ")"
                    ElseIf vcArrayStringSplit(i) = EnumClass.EnBillsModule.ICCandIBC Then
                        sQuery = sQuery & " where basetype in (" & BILLSCTRLTYPE.ICC & ")"
                    End If
                Else
                    If vcArrayStringSplit(i) = EnumClass.EnBillsModule.Cheque_Handling Then
                        sQuery = sQuery & " or basetype in(" & BILLSCTRLTYPE.COMM & "," & BILLSCTRLTYPE.DD & "," & BILLSCTRLTYPE.MT & ") "
                    ElseIf vcArrayStringSplit(i) = EnumClass.EnBillsModule.OBDC Then
                        sQuery = sQuery & " or basetype in(" & BILLSCTRLTYPE.OCC & "," & BILLSCTRLTYPE.LCP & "," & BILLSCTRLTYPE.OBC & ") "
                    ElseIf vcArrayStringSplit(i) = EnumClass.EnBillsModule.Remittance Then
                        sQuery = sQuery & " or basetype  in (" & BILLSCTRLTYPE.HomeCurrChequeRemittance & ")"
                    ElseIf vcArrayStringSplit(i) = EnumClass.EnBillsModule.ICCandIBC Then
                        sQuery = sQuery & " or basetype in (" & BILLSCTRLTYPE.ICC & ")"
                    End If
                    strTempBaseType = strTempBaseType & ", " & vcArrayStringSplit(intUbound)
                End If
            Next
            sQuery = sQuery & " Order by Code "
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseTypeListForMultipleBT", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns CallingCode, BaseType and Code for the bills whose calling code, ignoring case, is
    ''' one of the six fixed codes below, in database order.
    ''' </summary>
    Public Function fGetOCCOBCBaseList() As DataTable
        Try
            Dim strQuery As String
            strQuery = " Select CallingCode,BaseType,code from Billscontrol "
            strQuery = strQuery & " where  UPPER(CallingCode) in('OCC','CP','LCP', "
            strQuery = strQuery & "'OBC','BP','BD') "
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetOCCOBCBaseList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as fGetOCCOBCBaseList but is restricted to the calling codes ICC and IBC.
    ''' </summary>
    Public Function fGetICCIBCBaseList() As DataTable
        Try
            Dim strQuery As String
            strQuery = " Select CallingCode,BaseType,code from Billscontrol "
            strQuery = strQuery & " where  UPPER(CallingCode) in('ICC','IBC') "
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetICCIBCBaseList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads one BillsControl column, chosen by pFieldName, for the row with Code pCode and returns
    ''' it as a Double. If no row matches, the function result is never assigned, so 0 is returned.
    ''' </summary>
    Public Function fCheckFieldValues(ByRef pFieldName As BillsControlFields, ByRef pCode As Int32) As Double
        Dim dt As DataTable
        Dim strQuery, sFieldName As String
        sFieldName = ""
        Try
            Select Case pFieldName
                Case EnumClass.BillsControlFields.TypeCode
                    sFieldName = " basetype "
                Case EnumClass.BillsControlFields.OBCPOGLAC
                    sFieldName = " BCPOIssueGLAc "
                Case EnumClass.BillsControlFields.callingcode
                    sFieldName = " callingcode "
                Case EnumClass.BillsControlFields.chqreturnchrgplac
                    sFieldName = " chqreturnchrgplac "
                Case EnumClass.BillsControlFields.CODE
                Case EnumClass.BillsControlFields.commincomeplac
                    sFieldName = " commincomeplac "
                Case EnumClass.BillsControlFields.commpaidplac
                    sFieldName = " commpaidplac "
                Case EnumClass.BillsControlFields.description
                    sFieldName = " description "
                Case EnumClass.BillsControlFields.discountglac
                    sFieldName = " discountglac "
                Case EnumClass.BillsControlFields.GLNo
                    sFieldName = " GLNo "
                Case EnumClass.BillsControlFields.interestrecplac
                    sFieldName = " interestrecplac "
                Case EnumClass.BillsControlFields.marginglac
                    sFieldName = " marginglac "
                Case EnumClass.BillsControlFields.miscpaidplac
                    sFieldName = " miscpaidplac "
                Case EnumClass.BillsControlFields.miscincomeplac
                    sFieldName = " miscincomeplac "
                Case EnumClass.BillsControlFields.miscexpplac
                    sFieldName = " miscpaidplac "
                Case EnumClass.BillsControlFields.obcadvglac
                    sFieldName = " obcadvglac "
                Case EnumClass.BillsControlFields.odintrecvplac
                    sFieldName = " odintrecvplac "
                Case EnumClass.BillsControlFields.OthBankDDIssueGLAc
                    sFieldName = " OthBankDDIssueGLAc "
                Case EnumClass.BillsControlFields.postageincomeplac
                    sFieldName = " postageincomeplac "
                Case EnumClass.BillsControlFields.postagepaidplac
                    sFieldName = " postagepaidplac "
                Case EnumClass.BillsControlFields.purchaseglac
                    sFieldName = " purchaseglac "
                Case EnumClass.BillsControlFields.rebateexpplac
                    sFieldName = " rebateexpplac "
                Case EnumClass.BillsControlFields.SelfBrAdvGLAc
                    sFieldName = " SelfBrAdvGLAc "
                Case EnumClass.BillsControlFields.Status
                    sFieldName = " status "
                ' GLAc and GLNo both read the GLNo column.
                Case EnumClass.BillsControlFields.GLAc
                    sFieldName = " GLNo "
            End Select

            ' For pFieldName GLNo and pCode 7 the query is select  GLNo  from BillsControl where
            ' code = 7; the spaces padded around each column name keep the concatenated SQL valid.
            strQuery = "select " & sFieldName & " from BillsControl where code = " & pCode
            dt = OpenDataTable(strQuery, TableName, True)
            If dt.Rows.Count <> 0 Then
                ' Val reads only the leading numeric part of the text, so 12 gives 12, a NULL
                ' (empty string) gives 0, and a text column such as callingcode gives 0 unless it
                ' starts with digits.
                fCheckFieldValues = Val(dt.Rows(0)(0).ToString)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fCheckFieldValues", gModuleName, True)
        End Try
    End Function

    Public Function fGetBillTypeForBillsReceive() As DataTable
        Dim strQuery As String
        Try
            ' Keeps bill types whose BaseType is numerically below
            ' BILLSCTRLTYPE.DemandBillRemittance, so the result depends on the enum's numeric
            ' order; the boundary type itself is excluded.
            strQuery = " Select CallingCode,Code,BaseType from BillsControl where BaseType < " & BILLSCTRLTYPE.DemandBillRemittance
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBillTypeForBillsReceive", gModuleName, True)
        End Try
    End Function

    Public Function fGetBillTypeForRemittance() As DataTable
        Dim strQuery As String
        Try
            ' Mirrors fGetBillTypeForBillsReceive from the other side: it keeps BaseType values
            ' strictly above BILLSCTRLTYPE.CollectionCharges, with the boundary excluded.
            strQuery = " Select CallingCode,Code,BaseType from BillsControl where BaseType > " & BILLSCTRLTYPE.CollectionCharges
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBillTypeForRemittance", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns OBCAdvGLAc from a single BillsControl row as a Double, or 0 when the table is empty.
    ''' No order by is given, so the database decides which row supplies the value.
    ''' </summary>
    Public Function fGetHOAdvGLAc() As Double
        Dim dt As New DataTable
        Dim strQuery As String
        Try
            ' Oracle has no TOP, so the row limit uses rownum < 2 over a subquery; every other
            ' dbType gets the TOP 1 form.
            If dbType = DataBaseTypeEnum.Oracle Then
                strQuery = "select * from ( Select  OBCAdvGLAc from billscontrol ) where rownum < 2"
            Else
                strQuery = " Select top 1 OBCAdvGLAc from billscontrol "
            End If
            dt = OpenDataTable(strQuery, TableName, True)
            If (dt.Rows.Count <> 0) Then
                fGetHOAdvGLAc = CDbl(Val(dt.Rows(0)("OBCAdvGLAc").ToString))
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetHOAdvGLAc", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every Code in BillsControl, with no filter and no sorting.
    ''' </summary>
    Public Function GetCodeList() As DataTable
        Dim strQuery As String
        Try
            strQuery = " Select Code from Billscontrol "
            Return OpenDataTable(strQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCodeList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists CallingCode, BaseType and Code for rows whose Code is above 0, optionally narrowed by
    ''' ControlType.
    ''' </summary>
    Public Function fGetBaseTypeListForMAS_AIMAS(ByVal pControlType As Int16) As DataTable
        Dim Query As New Text.StringBuilder
        Try
            Query.Append(" Select CallingCode,BaseType,code from Billscontrol where code>0 ")
            If pControlType >= 0 Then
                ' The null-replacement function named by GetIsNullForSQL makes a NULL ControlType
                ' count as 0. So pControlType 0 matches both NULL and 0 rows, a positive value
                ' matches exactly, and any negative value skips the filter, unlike
                ' fGetBaseTypeList where -1 selects NULL or 0.
                Query.Append(" and " & GetIsNullForSQL() & "(ControlType,0) = " & pControlType)
            End If
            Return OpenDataTable(Query.ToString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetBaseTypeListForMAS_AIMAS", gModuleName, True)
        End Try
    End Function

End Class
