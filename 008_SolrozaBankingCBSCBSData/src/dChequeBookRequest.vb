' Reads and writes the ChequeBookRequest table through DataCommon. A request is soft-deleted by
' setting Status to 9, and most lists skip those rows. On Oracle, a new row's Auto comes from the
' SEQ_chequebookrequest sequence. The list methods filter by branch, authorisation, user
' department and the AsciiGenerated flag. GetChequeDataForAscii gathers live, authorised requests
' not yet generated, together with their account, customer and operation-mode details.
Imports System.Data
Imports System.Data.OracleClient

Public Class dChequeBookRequest
    Inherits DataCommon

    Private Const TableName As String = "ChequeBookRequest"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dChequeBookRequest"

    ''' <summary>
    ''' A non-blank sQuery is run as given and pAuto is ignored. The default query does not leave
    ''' out Status 9 rows.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto
            End If

            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' On Oracle only the first row gets a sequence value, so a table is expected to carry one new
    ''' request. On other databases Auto is left as the row holds it. An empty table skips numbering
    ''' and goes straight to UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Dim lAuto As Long = 0
        Try
            If dt.Rows.Count <> 0 Then
                If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                    lAuto = GetNextSequenceValue("SEQ_chequebookrequest")
                    dt.Rows(0)("Auto") = lAuto
                End If
            End If
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' When blnIncludeAsciiGen is False, requests already generated (AsciiGenerated not null and
    ''' not 0) are left out. BearerOrder 1 becomes 'Bearer', 2 becomes 'Order', and any other value
    ''' becomes null because the CASE has no ELSE.
    ''' </summary>
    Public Function GetList(ByVal pBranchCode As Integer, ByVal blnIncludeAsciiGen As Boolean) As DataTable
        Dim sQuery As String
        Dim sCondition As String
        Try
            If blnIncludeAsciiGen = False Then
                sCondition = " and (AsciiGenerated is null or AsciiGenerated=0) "
            End If
            sCondition &= " and BranchCode=" & pBranchCode
            sQuery = "Select Auto, AcNo, Pages, NoOfBooks, Particulars, Case BearerOrder When 1 Then 'Bearer' When 2 Then 'Order' End BearerOrder  " _
                    & " From ChequeBookRequest where " & GetIsNullForSQL() & "(Status,0) <> 9 " _
                    & sCondition _
                    & " Order By Auto"
            GetList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns MAX(Auto)+1 over all rows, deleted ones included, or 1 for an empty table.
    ''' </summary>
    Public Function GetNextAutoNo() As Integer
        Try
            GetNextAutoNo = ExecuteScalar("Select " & GetIsNullForSQL() & "(Max(Auto),0)+1 As AutoNo From ChequeBookRequest", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' With the default All_Records this returns every live request of the branch, whatever its
    ''' Authorised value. Only Only_UnAuthorised restricts the list to Authorised null or 0.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByRef pGetCondition As Enums.EnumClass.GetRecordConditionEnum = Enums.EnumClass.GetRecordConditionEnum.All_Records, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim sQuery As String
        Dim strCommonFields As String
        Dim iNum As Short = 0
        Dim strUserDeptCondition As String = ""
        Dim lUserDeptCode As Integer

        Try
            ' The department check reads UserDeptWiseAutho straight from BranchMaster. A null flag
            ' counts as 0, so there is no department filter in that case.
            iNum = ExecuteScalar("select " & GetIsNullForSQL() & "(UserDeptWiseAutho,0) from BranchMaster where code = " & pBranchCode, True)
            If iNum = 1 Then
                lUserDeptCode = ExecuteScalar("select " & GetIsNullForSQL() & "(userdeptcode,0) from users where code=" & pSpr, True)

                If lUserDeptCode > 0 Then
                    strUserDeptCondition = " and u.userdeptcode=" & lUserDeptCode & " "
                Else
                    ' A user whose department code is null or 0 gets an empty column-less table
                    ' when department-wise authorisation is on.
                    Return New DataTable
                End If

            End If

            strCommonFields = "Auto, AcNo, Pages, NoOfBooks, Particulars, EntryDate "
            sQuery = " Select " & strCommonFields & " from ChequeBookRequest Where BranchCode = " & pBranchCode & " and (Status is null or Status <> 9) "
            If pGetCondition = Enums.EnumClass.GetRecordConditionEnum.Only_UnAuthorised Then
                sQuery = sQuery & " and ( Authorised is null or Authorised = 0 ) "
            End If
            sQuery = sQuery & strUserDeptCondition
            GetUnAuthorisedList = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName, True)
        Finally
        End Try
    End Function

    Public Function DeleteChequeBookRequest(ByVal iAuto As Integer) As Object
        Dim strSQLString As String
        Try
            ' Marks the request deleted rather than removing it, so GetNextAutoNo still counts it.
            strSQLString = " Update ChequeBookRequest Set Status = 9 Where Auto = " & iAuto
            DeleteChequeBookRequest = ExecuteQuery(strSQLString, True, 180)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteChequeBookRequest", gModuleName, True)
        End Try
    End Function

    Public Function GetChequeDataForAscii(ByVal BaseType As Enums.EnumClass.BaseTypeEnum, ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer) As DataTable
        Try
            Dim sQuery As String
            sQuery = "select a.currencycode,a.basetype,a.Name,a.branchcode,m.trncode,cs.basetype as cBaseType" _
            & ",cs.resaddress1,cs.resaddress2,cs.resaddress3,cs.ResCity,cs.ResPin,isnull(Cs.constitution,0) as constitution" _
            & ",C.*, at.alphacode as AcTypeAlpha,cs.ResPhone1,cs.ResPhone2,cs.OffPhone1,cs.CellPhone,om.operationModeDescr" _
            & " from chequebookrequest c" _
            & " left outer join accounts a on c.acno=a.acno " _
            & " inner join accounttype at on a.Actype=at.Code and a.CurrencyCode=at.CurrencyCode " _
            & " left outer join micrtransactioncode m on a.basetype=m.basetype" _
            & " left outer join customer cs on a.customernumber=cs.code " _
            & " left outer join (" & GetSubQueryForLangDesc("operationmode", "Descr", "operationModeDescr", "code") & ") om on a.operationmode = om.code " _
            & " where isnull(c.status, 0) = 0 And isnull(c.authorised, 0) = 1 " _
            & " and isnull(c.asciigenerated,0)=0 "
            ' The branch range is applied only when BaseType is not All. The base-type equality is
            ' added whenever BaseType is not -1. With All, rows are also limited to MICR
            ' transaction code 12.
            If Not BaseType = Enums.EnumClass.BaseTypeEnum.All Then
                sQuery = sQuery & " and a.branchcode between " & pFromBranchCode & " and " & pToBranchCode
            End If
            If Not BaseType = -1 Then
                sQuery = sQuery & " and a.basetype=" & BaseType
            End If
            If BaseType = Enums.EnumClass.BaseTypeEnum.All Then
                sQuery = sQuery & " and m.trncode=12 "
            End If

            GetChequeDataForAscii = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeDataForAscii", gModuleName, True)
        End Try
    End Function


End Class
