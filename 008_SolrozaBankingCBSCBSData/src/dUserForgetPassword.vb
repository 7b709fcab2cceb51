' Stores and lists password reset requests kept in PasswordResetDetail. InsertUpdateRecord saves a
' request and, on Oracle, fills its UAuto key from a database sequence. GetUserForgetPasswordList
' returns Status 1 requests with no reset node, together with user, branch and authoriser details.
' IsUserRequestExists tells whether a user already has a request without an authorisation date.
' Failures are rethrown wrapped by basGen.LANVOVEXError.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dUserForgetPassword
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dUserForgetPassword"
    Private Const TableName As String = "PasswordResetDetail"
    Sub New()
        MyBase.New()
    End Sub
    Public Function GetRecord(ByVal intcode As Integer) As DataTable
        Try
            Dim sQueryString As String
            sQueryString = "select * from " & TableName & " where uauto = " & intcode
            GetRecord = OpenDataTable(sQueryString, TableName, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetRecord", gModuleName, True)
        End Try
    End Function

    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            If Me.DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Only the first row is checked, so the table is expected to hold a single
                ' request; an empty table makes Rows(0) throw, which surfaces through the catch
                ' below.
                If dt.Rows(0).RowState = DataRowState.Added Then
                    dt.Rows(0).Item("UAuto") = GetNextSequenceValue("PasswordResetDetail_SEQUENCE")
                End If
            End If
            InsertUpdateRecord = UpdateDataTable(dt, True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Function GetUserForgetPasswordList(ByVal branchCode As Integer) As DataTable
        Try
            Dim sQueryString As String
            ' The correlated subquery turns the authorising operator's code into that operator's
            ' alpha code.
            sQueryString = "select usp.uauto,usp.code,usp.alphacode,u.name,(select alphacode from users where code=USP.AuthoOperatorId) AuthoBy,"
            sQueryString &= "USP.AuthoDate,b.name as brname,b.code as brcode from PasswordResetDetail USP ,users U"
            ' A null reset node counts as 0, so rows with either null or 0 are listed.
            sQueryString &= ",branchmaster b where USP.Code = U.Code and  u.branchcode=b.code and usp.Status = 1 And " + GetIsNullForSQL() + "(usp.resetnode,0) = 0 "
            ' 9999 lists every branch; any other value limits the list to requests of that branch.
            If branchCode <> 9999 Then
                sQueryString &= " and usp.branchcode = " & branchCode
            End If
            sQueryString &= " order by u.code "
            GetUserForgetPasswordList = OpenDataTable(sQueryString, "UserForgetPassword", True)
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "GetUserForgetPasswordList", gModuleName, True)
        End Try
    End Function

    Public Function IsUserRequestExists(ByVal userCode As Object) As Boolean
        Try
            ' A request counts while AuthoDate is still null; single quotes in the code are
            ' doubled so the value stays inside the SQL literal.
            Dim pCount As Short = ExecuteScalar("select count(*) from PasswordResetDetail where AlphaCode='" & Convert.ToString(userCode).Replace("'", "''") & "' and authodate is null", True)
            If pCount > 0 Then
                Return True
            End If
            Return False
        Catch Excp As Exception
            Throw basGen.LANVOVEXError(Excp, "IsUserRequestExists", gModuleName, True)
        End Try
    End Function
End Class
