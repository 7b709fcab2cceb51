' Reads loan account-type settings, keyed by account type and currency code, from accounttypeLoan.
' It also saves edited rows back and fetches an account type's currency from AccountType. Most
' methods run one scalar query, wrap the column in a null-to-zero function, and turn the result
' into a flag, count or amount. Text values are quoted with single quotes doubled, while numbers
' are concatenated directly. GetTotalJointMemberLimit builds on GetJointMemberLimit, multiplying
' the per-member limit by the number of JointNames rows for the account.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports Solroza.Banking.CBS.CBSSource

Public Class dLoanAccountTypePara
    Inherits DataCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanAccountTypePara"
    Const TableName As String = "accounttypeLoan"
    ''' <summary>
    ''' Passing AcType 0 together with an empty CurrencyCode returns every row. Any other pair
    ''' filters on both fields, upper-casing each side so the currency matches regardless of case. A
    ''' supplied sQuery overrides both parameters.
    ''' </summary>
    Public Function GetRecord(ByRef AcType As Integer, ByRef CurrencyCode As String, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Dim strSql As String
        Try
            If IsNothing(sQuery) Then
                If AcType = 0 And CurrencyCode = "" Then
                    strSql = dbHelper.GetSelectQuery(TableName)
                Else
                    strSql = dbHelper.GetSelectQuery(TableName) & " where AcType = " & AcType & " and UPPER(CurrencyCode) = '" & Replace(CurrencyCode.ToUpper, "'", "''") & "'"
                End If
            Else
                strSql = sQuery
            End If
            Return OpenDataTable(strSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the limit review table, no key is assigned here, so the table must already hold
    ''' whatever key values the save requires.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As System.Data.DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try


    End Function

    ''' <summary>
    ''' Looks in AccountType, matched on its code column, rather than in accounttypeLoan. Under
    ''' Option Strict Off, a nonzero Rows.Count acts as True, so the first row's value is returned.
    ''' No rows yields an empty string.
    ''' </summary>
    Public Function GetCurrencyCode(ByVal AcType As Long) As String
        Dim mrs As System.Data.DataTable
        Dim strSql As String = ""


        Try

            mrs = New System.Data.DataTable

            strSql = "SElect CurrencyCode from AccountType where code = " & AcType & ""
            mrs = OpenDataTable(strSql, mrs, "", True)

            If mrs.Rows.Count Then
                GetCurrencyCode = mrs.Rows(0)("CurrencyCode").ToString
            Else
                Return ""
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyCode", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' A missing row or a null value reads as False. Any nonzero stored value reads as True, so 2
    ''' counts as True here. This differs from IsGoldMaxplus, which accepts only 1.
    ''' </summary>
    Public Function IsOnlyForMarried(ByVal intActype As Integer, ByVal strCurrencyCode As String) As Boolean
        Dim objMaxAcno As Object
        Dim strsql As String

        Try
            strsql = "select " & GetIsNullForSQL() & "(IsOnlyforMarried,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            objMaxAcno = ExecuteScalar(strsql, True)

            If IsNothing(objMaxAcno) OrElse IsDBNull(objMaxAcno) Then
                Return False
            Else

                ' CShort throws if the stored value falls outside the Short range, and that error
                ' is rethrown through LANVOVEXError.
                If CShort(objMaxAcno) = 0 Then
                    Return False
                End If
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsOnlyForMarried", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function

    ''' <summary>
    ''' The null check in the SQL turns a null column into 0. A result of Nothing, for example when
    ''' no row matches, also gives 0. Any other value is converted to Decimal implicitly under
    ''' Option Strict Off.
    ''' </summary>
    Public Function GetJointMemberLimit(ByVal intActype As Integer, ByVal strCurrencyCode As String) As Decimal
        Dim objMaxAcno As Object
        Dim strsql As String

        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select  nvl(LimitforJointMember,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            Else
                strsql = "select  isnull(LimitforJointMember,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            End If

            objMaxAcno = ExecuteScalar(strsql, True)

            If IsNothing(objMaxAcno) Then

                Return 0.0#
            Else
                Return objMaxAcno
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetJointMemberLimit", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Counts the JointNames rows for the account and multiplies the count by the per-member limit.
    ''' For example, 3 joint names with a limit of 50000 returns 150000. The count and the
    ''' per-member limit are also passed back through intNoofJointName and decJointLimit.
    ''' </summary>
    Public Function GetTotalJointMemberLimit(ByVal dblAcno As Double, ByVal intActype As Integer, ByVal strCurrencyCode As String, ByRef intNoofJointName As Integer, ByRef decJointLimit As Decimal) As Decimal
        Dim objMaxAcno As Object
        Dim strsql As String

        Try
            strsql = "select  count(*) from JointNames where Acno =" & dblAcno
            objMaxAcno = ExecuteScalar(strsql, True)

            ' On this early return, the two ByRef outputs keep whatever values the caller passed
            ' in.
            If IsNothing(objMaxAcno) OrElse IsDBNull(objMaxAcno) Then

                Return 0.0#
            Else
                intNoofJointName = objMaxAcno
                ' GetJointMemberLimit runs twice, once for the ByRef output and once for the
                ' product, so both calls query the database.
                decJointLimit = GetJointMemberLimit(intActype, strCurrencyCode)
                Return CInt(objMaxAcno) * GetJointMemberLimit(intActype, strCurrencyCode)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTotalJointMemberLimit", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function

    ''' <summary>
    ''' The null-to-zero wrapper means a null column reads as 0 and therefore False.
    ''' </summary>
    Public Function IsGoldMaxplus(ByVal intActype As Integer, ByVal strCurrencyCode As String) As Boolean
        Dim objMaxAcno As Object
        Dim strsql As String

        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select  nvl(IsGoldMaxplus,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            Else
                strsql = "select  isnull(IsGoldMaxplus,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            End If

            objMaxAcno = ExecuteScalar(strsql, True)

            If IsNothing(objMaxAcno) Then

                Return False
            Else
                ' Only a stored 1 counts as true, so 2 reads as False. CByte throws on negative
                ' values or values over 255, and that error surfaces through LANVOVEXError.
                If CByte(objMaxAcno) = 1 Then
                    Return True
                Else
                    Return False
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsGoldMaxplus", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function
    ''' <summary>
    ''' Works like IsGoldMaxplus on the IsReceivablePartyDebit column. A missing row gives False,
    ''' and only a stored 1 gives True.
    ''' </summary>
    Public Function IsReceivablePartyDebit(ByVal intActype As Integer, ByVal strCurrencyCode As String) As Boolean
        Dim objMaxAcno As Object
        Dim strsql As String

        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select  nvl(IsReceivablePartyDebit,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            Else
                strsql = "select  isnull(IsReceivablePartyDebit,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            End If

            objMaxAcno = ExecuteScalar(strsql, True)

            If IsNothing(objMaxAcno) Then

                Return False
            Else
                If CByte(objMaxAcno) = 1 Then
                    Return True
                Else
                    Return False
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsGoldMaxplus", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns drintapplyperiod, or 0 when the column is null or nothing comes back. Under Option
    ''' Strict Off the value is narrowed to Short implicitly, which throws if it does not fit.
    ''' </summary>
    Public Function DRIntPeriod(ByVal intActype As Integer, ByVal strCurrencyCode As String) As Short
        Dim objMaxAcno As Object
        Dim strsql As String

        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select  nvl(drintapplyperiod,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            Else
                strsql = "select  isnull(drintapplyperiod,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            End If

            objMaxAcno = ExecuteScalar(strsql, True)

            If IsNothing(objMaxAcno) Then
                Return 0
            Else
                Return objMaxAcno
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DRIntPeriod", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Only a stored RestrictUnAuthoCrEntry of 1 returns True. A null, 0, any other byte value, or
    ''' a missing row returns False.
    ''' </summary>
    Public Function IsUnauthorisedSecondCreditEntryRestrict(ByVal intActype As Integer, ByVal strCurrencyCode As String) As Boolean
        Dim objMaxAcno As Object
        Dim strsql As String

        Try

            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                strsql = "select  nvl(RestrictUnAuthoCrEntry,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            Else
                strsql = "select  isnull(RestrictUnAuthoCrEntry,0) from AccounttypeLoan where actype =" & intActype & " and currencycode ='" & Replace(strCurrencyCode, "'", "''") & "'"
            End If

            objMaxAcno = ExecuteScalar(strsql, True)

            If IsNothing(objMaxAcno) Then

                Return False
            Else
                If CByte(objMaxAcno) = 1 Then
                    Return True
                Else
                    Return False
                End If

            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsUnauthorisedSecondCreditEntryRestrict", gModuleName, True)
        Finally
            objMaxAcno = Nothing
        End Try


    End Function


End Class
