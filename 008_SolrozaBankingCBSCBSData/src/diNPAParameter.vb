' Reads and saves NPA classification parameters in iNPAParameter. Most lookups keep only rows
' whose status, read as 0 when null, equals 1, and several narrow the list to rows whose
' StartAcType to EndAcType range contains a given account type. GetRecord and InsertUpdateRecord
' work on rows keyed by auto, while GetRecordByCode, GetNPADescritpion and
' IsReceivableIntReversReq find rows by their Code. Errors are rethrown through LANVOVEXError with
' this module's name.
Option Strict On
Option Explicit On 

Imports Solroza.Banking.CBS.iCBSEnums.GeneralEnums

Public Class diNPAParameter
    Inherits DataCommon
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.diNPAParameter"
    Protected Const TableName As String = "iNPAParameter"

    Public Function GetRecord(ByVal iAuto As Integer _
        , Optional ByRef sQuery As String = Nothing, Optional ByVal dt As DataTable = Nothing) As DataTable
        Try
            Dim SSQL As String

            If IsNothing(sQuery) OrElse sQuery.Trim = "" Then
                SSQL = dbHelper.GetSelectQuery(TableName) & " where auto = " & iAuto
            Else
                SSQL = sQuery
            End If

            Return OpenDataTable(SSQL, dt, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim iAuto As Integer
            ' Added rows get consecutive auto values starting from GetNextAutoNo, in the order
            ' they sit in the table; other rows are saved with their existing auto.
            iAuto = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("auto") = iAuto
                    iAuto = iAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetNPATypeList() As System.Data.DataTable
        Try
            Dim dt As DataTable
            Dim SSQL As String

            ' The result carries only auto, code, classification and operator of active rows,
            ' sorted by code.
            SSQL = "select auto,code,classification,operator from inpaparameter where  " & GetIsNullForSQL & "(status,0) = 1 order by code"
            dt = OpenDataTable(SSQL, TableName, True)

            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPATypeList", gModuleName, True)
        Finally
        End Try
    End Function

    'This retruns the List of NPA Codes based on the Account Type
    Public Function GetList(ByVal pAcType As Integer) As System.Data.DataTable
        Try
            Dim dt As DataTable
            Dim SSQL As String
            SSQL = dbHelper.GetSelectQuery("inpaparameter") & " where " & GetIsNullForSQL() & "(status,0)=1"
            ' An account type of 0 or less skips the range test and returns every active row; with
            ' 5, a row covering 3 to 8 is kept and one covering 6 to 9 is not.
            If pAcType > 0 Then
            SSQL = SSQL & " and " & pAcType & " between startactype and endactype"
            End If
            SSQL = SSQL & " order by code"
            dt = OpenDataTable(SSQL, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function GetListWithNpacode(ByVal pAcType As Integer, ByVal bytNPAcode As Byte) As System.Data.DataTable
        Try
            Dim dt As DataTable
            Dim SSQL As String
            SSQL = dbHelper.GetSelectQuery("inpaparameter") & " where " & GetIsNullForSQL() & "(status,0)=1"

            ' The NPA code condition sits inside the account type test, so when pAcType is 0 or
            ' less bytNPAcode is ignored and all active rows come back.
            If pAcType > 0 Then
                SSQL = SSQL & " and " & pAcType & " between startactype and endactype and npacode=" & bytNPAcode & ""
            End If
            SSQL = SSQL & " order by code"

            dt = OpenDataTable(SSQL, TableName, True)
            Return dt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListWithNpacode", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function GetListSubCodeWise(ByVal pAcType As Integer, ByVal intSubCode As Integer) As System.Data.DataTable
        Try
            Dim dt As DataTable
            Dim SSQL As String
            SSQL = dbHelper.GetSelectQuery("inpaparameter") & " where " & GetIsNullForSQL() & "(status,0)=1"
            If pAcType > 0 Then
                SSQL = SSQL & " and " & pAcType & " between startactype and endactype"
            End If
            ' The sub code condition applies whatever the account type; because a null sub code
            ' counts as 0 and must also be above 0, passing 0 for intSubCode returns no rows.
            SSQL = SSQL & " and " & GetIsNullForSQL() & " (npasubcode,0)=" & intSubCode & " and " & GetIsNullForSQL() & " (npasubcode,0) > 0 order by code"

            dt = OpenDataTable(SSQL, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function GetRecordByCode(ByVal pNPACode As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            Dim dt As DataTable
            Dim SSQL As String
            ' Unlike the list methods, the default query here has no status condition, so inactive
            ' parameters are found too.
            If sQuery Is Nothing OrElse sQuery = "" Then
                SSQL = dbHelper.GetSelectQuery(TableName) & " where Code = " & pNPACode
            Else
                SSQL = sQuery
            End If
            dt = OpenDataTable(SSQL, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCode", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function GetNPADescritpion(ByVal Code As Short) As String
        Try
            Dim stNPADescr As String
            Dim SSQL As String
            ' The classification is taken only from an active row with the given Code and turned
            ' into text with CStr.
            SSQL = "select classification from inpaparameter where Code=" & Code & " and " & GetIsNullForSQL() & "(status,0) = 1 "
            stNPADescr = CStr(ExecuteScalar(SSQL, True))
            Return stNPADescr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPADescritpion", gModuleName, True)
        End Try
    End Function


    Public Function GetNPACodeWithName() As DataTable
        Dim dt As DataTable
        Try
            ' Code is returned under the name NPACode beside Classification, for active rows in no
            ' set order.
            Dim SSQL As String = "Select Code as NPACode,Classification from iNPAParameter where " & GetIsNullForSQL() & "(status,0)=1"
            dt = OpenDataTable(SSQL, TableName, True)
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNPACodeWithName", gModuleName, True)
        End Try
    End Function

    Public Function IsReceivableIntReversReq(ByVal bytNPACode As Byte, ByVal intAcType As Integer) As Boolean
        Dim objRes As Object
        Try
            Dim SSQL As String
            ' The count ignores status and needs the account type inside the row's range,
            ' ReceivableIntReversReq set to 1 and a matching code.
            SSQL = "select count(*) from  inpaparameter where " & intAcType & "  between StartAcType and EndAcType and ReceivableIntReversReq=1 and code =" & bytNPACode
            objRes = ExecuteScalar(SSQL, True)
            ' A null or missing count is treated as false; any count above 0 means reversal of
            ' receivable interest is required.
            If IsNothing(objRes) Or IsDBNull(objRes) Then
                Return False
            ElseIf CInt(objRes) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsReceivableIntReversReq", gModuleName, True)
        Finally
            objRes = Nothing
        End Try
    End Function
End Class
