' Reads and writes the field values stored for a customer's securities under a credit line, keyed
' by CustNo, SecurityCrLineNo, SerialNumber and FieldNumber. GetNextSerialNumber gives the serial
' for a new security, and InsertUpdateRecord saves the table the caller edited. The list queries
' return all field rows, the fields of one serial, or only the FieldNumber 99 rows, alone or
' joined with captions or master data. GetSecurityDataList formats stored values one way for
' Oracle and another way for other databases, and each method rethrows a failure through
' LANVOVEXError with its name.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums
Imports VB = Microsoft.VisualBasic
Public Class dCustomerSecurityData

    Inherits DataCommon

    Private Const TableName As String = "CustomerSecurityData"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerSecurityData"

    '*******************************************************************
    'Function:      GetRecord
    'Description:
    '*******************************************************************
    Function GetRecord(ByVal pCustNo As Integer, ByVal pSecLineNo As Short, ByVal pSrNo As Short, ByVal pFldNo As Short, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Dim strQuery As String

        Try
            ' If sQuery is blank, the query selects the single field row matching all four key
            ' parts; a non-blank sQuery is run as given and the key arguments are ignored.
            If sQuery.Trim() = "" Then
                strQuery = dbHelper.GetSelectQuery(TableName) & " Where CustNo=" & pCustNo & " And SecurityCrLineNo=" & pSecLineNo & " And SerialNumber=" & pSrNo & " And FieldNumber=" & pFldNo
            Else
                strQuery = sQuery
            End If

            GetRecord = OpenDataTable(strQuery, dt, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    '*******************************************************************
    'Function:      InsertUpdateRecord
    'Description:
    '*******************************************************************
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            ' Unlike the remarks table, no key is assigned here, so the caller must fill in all
            ' four key columns on new rows before saving.
            InsertUpdateRecord = UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    '*******************************************************************
    'Function:      GetNextSerialNumber
    'Description:
    '*******************************************************************
    Function GetNextSerialNumber(ByVal pCustNo As Integer, ByVal pSecLineNo As Short) As Integer
        Dim dt As New DataTable

        Try
            ' Max over no matching rows gives NULL, so the first serial for a customer and credit
            ' line becomes 1. If the largest serial is 4, the result is 5.
            dt = OpenDataTable("Select Max(SerialNumber)+ 1 As NewValue From CustomerSecurityData Where CustNo=" & pCustNo & " And SecurityCrLineNo=" & pSecLineNo, "", True)
            If dt.Rows.Count <> 0 Then
                ' A null aggregate maps to 1; otherwise the computed value is returned. The Else
                ' branch is a fallback for a result with no rows.
                GetNextSerialNumber = IIf(IsDBNull(dt.Rows(0).Item(0)), 1, dt.Rows(0).Item(0))
            Else
                GetNextSerialNumber = 1
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName, True)
        End Try
    End Function

    '*******************************************************************
    'Function:      GetList
    'Description:
    '*******************************************************************
    Function GetList(ByVal pCustNo As Integer, ByVal pSecLineNo As Short) As DataTable
        Dim sSQL As String
        Try
            ' Returns only the key columns, ordered by serial and then field, so the rows of each
            ' security stay together.
            sSQL = "Select CustNo,SecurityCrLineNo,SerialNumber,FieldNumber From CustomerSecurityData" & _
                   " Where CustNo=" & pCustNo & " And SecurityCrLineNo=" & pSecLineNo & _
                   " Order By SerialNumber,FieldNumber"
            GetList = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    '*******************************************************************
    'Function:      GetList_SerialNo
    'Description:
    '*******************************************************************
    Function GetList_SerialNo(ByVal pCustNo As Integer, ByVal pSecLineNo As Short, ByVal pSerialNumber As Short) As DataTable
        Dim sSQL As String
        Try
            ' All returned rows share pSerialNumber, so the order works out to FieldNumber order.
            sSQL = "Select CustNo,SecurityCrLineNo,FieldNumber From CustomerSecurityData" & _
                   " Where CustNo=" & pCustNo & " And SecurityCrLineNo=" & pSecLineNo & _
                   " And SerialNumber=" & pSerialNumber & _
                   " Order By SerialNumber,FieldNumber"
            GetList_SerialNo = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName, True)
        End Try
    End Function


    '*******************************************************************
    'Function:      GetSecurityDataListForDisplay
    '*******************************************************************
    Function GetSecurityDataListForDisplay(ByVal pCustNo As Integer, ByVal pSecLineNo As Short) As DataTable
        Dim sSQL As String
        Try
            ' The joins keep only FieldNumber 99 values that have both a matching
            ' CustomerSecurityMaster row for the credit line and a SecurityCaption row for the
            ' same base code and field.
            sSQL = "Select CD.SerialNumber,CD.ValueN" & _
                    " From CustomerSecurityMaster CS,CustomerSecurityData CD,SecurityCaption SC" & _
                    " Where CS.CustNo = CD.CustNo" & _
                    " And CS.SecurityCrLineNo = CD.SecurityCrLineNo " & _
                    " And SC.SecurityBaseCode=CS.SecurityBaseCode" & _
                    " And CD.SecurityBaseCode=SC.SecurityBaseCode " & _
                    " And SC.FieldNumber=99" & _
                    " And SC.FieldNumber=CD.FieldNumber " & _
                    " And CS.CustNo=" & pCustNo & _
                    " And CS.SecurityCrLineNo=" & pSecLineNo

            GetSecurityDataListForDisplay = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
    End Function
    '*******************************************************************
    'Function:      GetSecurityDataListForDisplayForAdd
    '*******************************************************************
    Function GetSecurityDataListForDisplayForAdd(ByVal pCustNo As Integer, ByVal pSecLineNo As Short) As DataTable
        Dim sSQL As String
        Try
            ' Any Securitytype other than 0, including null, is labelled 'Collateral', because a
            ' null comparison falls through to the Else branch.
            sSQL = "select SerialNumber,ValueN,SecurityBaseCode,case when Securitytype = 0 then 'Primary' else 'Collateral' end as SecurityType,SecurityCode " & _
            "from CustomerSecurityData " & _
            "where custno=" & pCustNo & " and SecurityCrLineNo=" & pSecLineNo & " " & _
            "and FieldNumber=99"
            GetSecurityDataListForDisplayForAdd = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplayForAdd", gModuleName, True)
        End Try
    End Function


    '*******************************************************************
    'Function:      GetSecurityDataList
    '*******************************************************************
    Function GetSecurityDataList(ByVal pCustNo As Integer, ByVal pSecLineNo As Short, ByVal pSerialNo As Short) As DataTable
        Dim sSQL As String
        Try
            ' Both branches return the SecurityCaption columns plus one text column, Value,
            ' ordered by TabIndex and then FieldNumber, so that callers see the same shape
            ' whatever the database.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The first non-null of ValueD, ValueN and ValueV is used, in that order. Dates
                ' become DD/MM/YYYY, and numbers are zero-padded to 14 integer and 5 decimal
                ' digits.
                sSQL = "Select " & dbHelper.GetFieldNames("SecurityCaption", "SC") & ", Case when SD.ValueD Is Not Null then to_char(SD.ValueD,'DD/MM/YYYY')  when SD.ValueN Is Not Null then to_char(SD.ValueN,'00000000000000.00000') Else SD.ValueV End as Value" & _
                " From SecurityCaption SC,CustomerSecurityData SD" & _
                    " Where SC.SecurityBaseCode = SD.SecurityBaseCode" & _
                    " And SD.CustNo= " & pCustNo & _
                    " And SD.SecurityCrLineNo=" & pSecLineNo & _
                    " And SC.FieldNumber = SD.FieldNumber " & _
                    " And SD.SerialNumber=" & pSerialNo & _
                    " Order By SC.TabIndex,SC.FieldNumber"
            Else
                ' coalesce keeps the same priority as the Oracle CASE. Style 103 gives dd/mm/yyyy,
                ' and a ValueN of 1250.5 with a null ValueD becomes '1250.50000' after the
                ' decimal(19,5) conversion.
                sSQL = "Select " & dbHelper.GetFieldNames("SecurityCaption", "SC") & ", coalesce(convert(varchar,SD.ValueD,103),convert(varchar(20),convert(decimal(19,5),SD.ValueN)),SD.ValueV) as Value" & _
                " From SecurityCaption SC,CustomerSecurityData SD" & _
                    " Where SC.SecurityBaseCode = SD.SecurityBaseCode" & _
                    " And SD.CustNo= " & pCustNo & _
                    " And SD.SecurityCrLineNo=" & pSecLineNo & _
                    " And SC.FieldNumber = SD.FieldNumber And SD.SerialNumber=" & pSerialNo & _
                    " Order By SC.TabIndex,SC.FieldNumber"

            End If

            GetSecurityDataList = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function

    '*******************************************************************
    'Function:      GetSecurityDataListForLien
    '*******************************************************************
    Function GetSecurityDataListForLien(ByVal pCustNo As Integer, ByVal pSecLineNo As Short, ByVal pSerialNo As Short) As DataTable

        Dim sSQL As String
        Try

            ' Returns every column of every field row for one security serial, with no caption
            ' join and no formatting.
            sSQL = dbHelper.GetSelectQuery(TableName) & " Where CustNo=" & pCustNo & " And SecurityCrLineNo = " & pSecLineNo & " And SerialNumber = " & pSerialNo

            GetSecurityDataListForLien = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function

    '*******************************************************************
    'Function:      GetSecurityDataListForDisplayForBG
    '*******************************************************************
    Function GetSecurityDataListForDisplayForBG(ByVal pCustNo As Integer) As DataTable
        Dim sSQL As String
        Try
            ' Lists the FieldNumber 99 rows for every credit line of the customer, with
            ' SecurityCrLineNo included so that callers can tell the lines apart.
            sSQL = "select SerialNumber,ValueN,SecurityBaseCode,case when Securitytype = 0 then 'Primary' else 'Collateral' end as SecurityType,SecurityCode,SecurityCrLineNo " & _
            "from CustomerSecurityData  " & _
            "where custno=" & pCustNo & "  and FieldNumber=99"
            ' The correlated subquery keeps only credit lines where Drawingpower minus UsedAmount
            ' is above zero, treating nulls as 0. A line with 100000 and a null used amount is
            ' kept, while one with 50000 and 50000 is dropped.
            sSQL &= " and securitycrlineno in (select securitycrlineno from customersecuritymaster where coalesce(Drawingpower,0)-coalesce(UsedAmount,0) > 0 and custno =CustomerSecurityData.custno) "
            GetSecurityDataListForDisplayForBG = OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplayForBG", gModuleName, True)
        End Try
    End Function


End Class
