' Maintains customer-type definitions, each with a base type, a description, a customer-number
' series from seriesfrom to seriesto, and flags for active, mobile, check digit and HUF. New types
' are numbered from the current highest customertype plus one. The series and description checks
' let a caller reject a type whose series start falls inside another type's range, whose range
' would take in another type's start, or whose description is already used in any letter case.
' Lookup lists return only authorised types, some of them only active ones too. The flag readers
' answer False whenever the type is missing or its flag is not exactly 1.
Imports System.Data
Imports Microsoft.VisualBasic
Imports System
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dCustomerTypeControl
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerTypeControl"
    Protected Const TableName As String = "CustomerTypeControl"
    Public Function GetRecord(ByVal intCustType As Int16, Optional ByRef sQuery As String = "", Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim strSQL As String
            ' A non-blank sQuery replaces the customertype filter entirely.
            If sQuery.Trim = "" Then
                strSQL = dbHelper.GetSelectQuery(TableName) & " where customertype=" & intCustType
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
            ' One value is fetched and advanced after each use, so every added row in dt is given
            ' its own code.
            intNewValue = GetNextCustType()
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("customertype") = intNewValue
                    intNewValue = intNewValue + 1
                End If
            Next
            InsertUpdateRecord = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetNextCustType() As Int16
        Try
            Dim dTable As New DataTable
            ' Max over an empty table is null, which becomes 1; the result is narrowed to Int16,
            ' so type codes must fit that range.
            dTable = OpenDataTable("select max(customertype)+ 1 as NewValue from customertypecontrol", dTable, TableName)
            ' When no row comes back, the function keeps its default value of 0.
            If dTable.Rows.Count <> 0 Then
                GetNextCustType = IIf(IsDBNull(dTable.Rows(0).Item(0)), 1, dTable.Rows(0).Item(0))
            End If
            dTable = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextCustType", gModuleName)
        End Try
    End Function
    Public Function GetList(ByVal intBaseType As Enums.EnumClass.CustomerTypesEnum, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strSQL As String

            ' Only authorised, active types of the requested base type are listed, and a null
            ' IsForMobile is returned as 0.
            strSQL = "select customertype,description," & GetIsNullForSQL() & "(IsForMobile,0) as IsForMobile from customertypecontrol where " & _
            " basetype=" & intBaseType & " and authorised=1 and IsActive = 1"
            strSQL = strSQL & " order by customertype"
            GetList = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    Public Function SeriesDuplicateCheck(ByVal lgSeriesFrom As Int32, ByRef intRtnCustType As Short, ByRef strRtnDescr As String) As Boolean
        Dim dt As New DataTable
        Try
            SeriesDuplicateCheck = False
            Dim strSQL As String
            ' BETWEEN is inclusive: with an existing range of 1000 to 1999, a start of 1000, 1500
            ' or 1999 each reports a clash. If several types match, the first row returned
            ' supplies the ByRef type and the trimmed description.
            strSQL = dbHelper.GetSelectQuery("customertypecontrol") & " where " & lgSeriesFrom & " between seriesfrom and seriesto"

            dt = OpenDataTable(strSQL, dt, TableName)
            If dt.Rows.Count > 0 Then
                intRtnCustType = dt.Rows(0)("CustomerType")
                strRtnDescr = Trim(dt.Rows(0)("Description"))
                SeriesDuplicateCheck = True
            End If
            dt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SeriesDuplicateCheck", gModuleName)
        End Try
    End Function
    Public Function DuplicateDescription(ByVal strDescr As String) As Boolean
        Dim dTable As New DataTable
        Try
            Dim strSQL As String
            ' Both sides are upper-cased, so the check ignores case. The input is trimmed, and
            ' each single quote is doubled so that a description containing an apostrophe stays
            ' inside the SQL literal.
            strSQL = "select customertype from customertypecontrol " & _
                     " where UPPER(description)='" & Replace(Trim(strDescr.ToUpper), "'", "''") & "'"
            dTable = OpenDataTable(strSQL, TableName)

            DuplicateDescription = False
            If dTable.Rows.Count > 0 Then
                DuplicateDescription = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DuplicateDescription", gModuleName)
        Finally
            dTable = Nothing
        End Try
    End Function

    Public Function GetListForModify(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim strSQL As String
            Dim dt As DataTable
            ' Unlike GetList, this includes inactive types and returns every base type.
            strSQL = "select customertype,basetype,description,seriesfrom," & _
            " currentseriesno,seriesto,createdate,isactive,isForMobile,checkdigitreq,ishuf from customertypecontrol where" & _
            " authorised=1 order by customertype"
            dt = OpenDataTable(strSQL, TableName)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForModify", gModuleName)
        End Try
    End Function

    Public Function checkSeriesMisMatch(ByVal pEndSeriesNo As Integer, ByVal pCustType As Integer, ByVal pSeriesFrom As Integer) As Boolean
        Dim dtMisMatch As New DataTable
        Try
            ' True when another type's SeriesFrom lies after pSeriesFrom and at or before
            ' pEndSeriesNo. Example: pSeriesFrom 1000 with pEndSeriesNo 2500 clashes with a type
            ' starting at 2000, but not with types starting at 1000 or 2600.
            Dim strSQL As String = dbHelper.GetSelectQuery(TableName) & " Where CustomerType<>" & pCustType & " And " & pEndSeriesNo & " >= SeriesFrom And SeriesFrom>" & pSeriesFrom
            dtMisMatch = OpenDataTable(strSQL, dtMisMatch, TableName)
            If dtMisMatch.Rows.Count > 0 Then
                Return True
            End If
            Return False

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForModify", gModuleName)
        End Try

    End Function

    Public Function GetCustomerTypeList(ByVal pBranchCode As Long) As DataTable
        Try
            Dim strSQL As String
            ' A null isactive counts as inactive, and ordering by basetype then customertype
            ' groups each type under its base type.
            strSQL = "select basetype,customertype,description from customertypecontrol where authorised=1 " & _
            " and " & GetIsNullForSQL() & "(isactive,0)=1 order by basetype,customertype"
            GetCustomerTypeList = OpenDataTable(strSQL, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCustomerTypeList", gModuleName)
        End Try
    End Function

    Public Function CheckDuplicateIsForMobile(ByVal pCustomerType As Short) As Boolean
        Try
            Dim strSQL As String, strResult As Object
            ' The type being checked is left out of the count, so it can keep its own mobile flag;
            ' a result above 0 means another active type already carries the flag.
            strSQL = "select count(*) from customertypecontrol where " & GetIsNullForSQL() & "(isactive,0)=1 " & _
            " and " & GetIsNullForSQL() & "(isformobile,0) = 1 and customertype <> " & pCustomerType

            strResult = ExecuteScalar(strSQL)

            If Not IsDBNull(strResult) Then
                If strResult > 0 Then
                    CheckDuplicateIsForMobile = True
                    Exit Function
                End If
            End If

            CheckDuplicateIsForMobile = False
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckDuplicateIsForMobile", gModuleName)
        End Try
    End Function


    Function getDesc(ByVal intCustomerType As Integer, ByVal intCustBaseType As Integer) As String
        Try
            Dim sSQL As String = ""
            Dim sResult As Object

            sSQL = "select Description from CustomerTypeControl where CustomerType = " & intCustomerType
            ' A base type of 0 or less leaves the base-type condition off, so the match is on
            ' customertype alone.
            If intCustBaseType > 0 Then
                sSQL = sSQL & " And BaseType = " & intCustBaseType
            End If

            sResult = ExecuteScalar(sSQL)

            ' When no type matches, an empty string is returned.
            If Not IsNothing(sResult) Then
                getDesc = sResult
            Else
                getDesc = ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getDesc", gModuleName)
        End Try
    End Function

    Function isCheckDigitReq(ByVal intCustType As Int16) As Boolean
        Try
            ' A null checkdigitreq reads as 0, and a missing type gives no value and returns
            ' False; only a stored 1 returns True.
            Dim strResult As Object = ExecuteScalar("select " & GetIsNullForSQL() & "(checkdigitreq,0)  from CustomerTypeControl where CustomerType = " & intCustType)
            If IsNothing(strResult) Then
                Return False
            End If
            If IsDBNull(strResult) Then
                Return False
            End If
            If CType(strResult, Byte) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isCheckDigitReq", gModuleName)
        Finally

        End Try
    End Function

    Function IsCustomerTypeHUF(ByVal intCustType As Int16) As Boolean
        Try
            ' Applies the same rule as isCheckDigitReq to the ishuf flag.
            Dim strResult As Object = ExecuteScalar("select " & GetIsNullForSQL() & "(ishuf,0)  from CustomerTypeControl where CustomerType = " & intCustType)
            If IsNothing(strResult) Then
                Return False
            End If
            If IsDBNull(strResult) Then
                Return False
            End If
            If CType(strResult, Byte) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerTypeHUF", gModuleName)
        Finally

        End Try
    End Function

    Function IsCustomerHUF(ByVal custNo As Integer) As Boolean
        Try
            ' The customer's type is found through the customer table. A customer code with no row
            ' leaves the inner select empty, so nothing matches and False is returned.
            Dim strResult As Object = ExecuteScalar("select " & GetIsNullForSQL() & "(ishuf,0)  from CustomerTypeControl where CustomerType = (select CustomerType from customer where code=" & custNo.ToString() & ") ")
            If IsNothing(strResult) Then
                Return False
            End If
            If IsDBNull(strResult) Then
                Return False
            End If
            If CType(strResult, Byte) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsCustomerHUF", gModuleName)
        Finally

        End Try
    End Function
End Class
