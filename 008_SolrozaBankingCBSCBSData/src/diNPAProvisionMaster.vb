' Reads and updates NPA provision records in iNPAProvisionMaster per account number, with
' npanature 1 rows totalled as interest provision and npanature 2 rows as principal provision.
' GetReverseInt_PrinProvAmt sums the open provision less the amounts already reversed.
' UpdateReverseAmtWhenCredit adds newly reversed amounts and stamps the account's
' lastnpaprovrevdate, which the summing query then uses to exclude that account for the same
' working date. UpdateStatusWhenReversed marks the open rows as reversed, where open means a
' status other than 9 and an isreversed of 0 or null.
Imports System.Transactions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports System.Data.OracleClient


Imports Solroza.Banking.CBS.Enums

Public Class diNPAProvisionMaster
    Inherits DataCommon
    Private Const gModuleName As String = "CBSData.diNPAProvisionMaster"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A non-Nothing sQuery is used as the whole query and pAuto is ignored; otherwise the table's
    ''' select from dbHelper.GetSelectQuery gets a where clause on auto.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim sSelectQuery As String

            If IsNothing(sQuery) Then
                sSelectQuery = dbHelper.GetSelectQuery("iNPAProvisionMaster") & " where auto = " & pAuto
            Else
                sSelectQuery = sQuery
            End If

            GetRecord = OpenDataTable(sSelectQuery, "iNPAProvisionMaster", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Only the first row is checked and numbered, so rs must hold at least one row. Its
            ' Auto comes from GetNextAutoNo for this table.
            If rs.Rows(0).RowState = DataRowState.Added Then
                rs.Rows(0)("Auto") = GetNextAutoNo("iNPAProvisionMaster")
            End If
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The output totals are reset to zero only when a query returns rows; with no matching rows,
    ''' crOutTotIntProvAmt, crOutTotPrinProvAmt and decBaseAmt keep what the caller passed in. The
    ''' function returns True on success and never writes pOutErrStr.
    ''' </summary>
    Public Function GetReverseInt_PrinProvAmt(ByVal pAcno As Double, ByVal pNPACode As Short, ByVal pWorkingDate As Date, ByRef crOutTotIntProvAmt As Decimal, ByRef crOutTotPrinProvAmt As Decimal, ByRef pOutErrStr As String, Optional ByRef decBaseAmt As Decimal = 0) As Boolean
        Dim mHOTransQuery As String
        Dim tdTempNPA As DataTable
        Try
            mHOTransQuery = "select " & GetIsNullForSQL() & "(i.provision,0)-" & _
                GetIsNullForSQL() & "(i.reversamount,0) from iNPAProvisionMaster i,accountmaster am" & _
                " where i.acno=am.acno and i.acno=" & pAcno & " and i.npanature=1 and " & _
                GetIsNullForSQL() & "(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null)"

            ' A pNPACode of 0 totals across all NPA codes.
            If pNPACode <> 0 Then
                mHOTransQuery = mHOTransQuery & " and i.npacode=" & pNPACode
            End If


            ' The default Date value skips the date filter. Otherwise, an account whose
            ' lastnpaprovrevdate is on or after the working date contributes nothing.
            If IsDate(pWorkingDate) AndAlso pWorkingDate <> #12:00:00 AM# Then
                mHOTransQuery = mHOTransQuery & " and (am.lastnpaprovrevdate is null or am.lastnpaprovrevdate<'" & GetDateStringForSQL(pWorkingDate, False) & "')"
            End If

            tdTempNPA = OpenDataTable(mHOTransQuery, "TempNPA", True)

            ' Every returned row is added into the total.
            If tdTempNPA.Rows.Count > 0 Then
                crOutTotIntProvAmt = 0
                ' Each row adds provision minus reversamount. For example, rows of 500 less 200
                ' and of 300 less nothing give 300 + 300 = 600.
                For Each drNPA As DataRow In tdTempNPA.Rows
                    crOutTotIntProvAmt += CDec(drNPA.Item(0))
                Next
            End If


            mHOTransQuery = "select " & GetIsNullForSQL() & "(i.provision,0)-" & _
                        GetIsNullForSQL() & "(i.reversamount,0)," & _
                        GetIsNullForSQL() & "(i.baseamount,0) as baseamount from iNPAProvisionMaster i,accountmaster am" & _
                        " where i.acno=am.acno and i.acno=" & pAcno & " and i.npanature=2 and " & _
                        GetIsNullForSQL() & "(i.status,0)<>9 and (i.isreversed=0 or i.isreversed is null)"

            If pNPACode <> 0 Then
                mHOTransQuery = mHOTransQuery & " and i.npacode=" & pNPACode
            End If

            If IsDate(pWorkingDate) AndAlso pWorkingDate <> #12:00:00 AM# Then
                mHOTransQuery = mHOTransQuery & " and (am.lastnpaprovrevdate is null or am.lastnpaprovrevdate<'" & GetDateStringForSQL(pWorkingDate, False) & "')"
            End If

            tdTempNPA = OpenDataTable(mHOTransQuery, "TempNPA1", True)

            If tdTempNPA.Rows.Count > 0 Then
                crOutTotPrinProvAmt = 0
                For Each drNPA As DataRow In tdTempNPA.Rows
                    crOutTotPrinProvAmt += CDec(drNPA.Item(0))
                Next
                ' decBaseAmt takes the baseamount column of the first row only.
                decBaseAmt = tdTempNPA.Rows(0).Item(1)

            End If

            GetReverseInt_PrinProvAmt = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReverseInt_PrinProvAmt", gModuleName, True)
        Finally
            tdTempNPA = Nothing
        End Try
    End Function

    Public Function UpdateReverseAmtWhenCredit(ByVal pAcno As Double, ByVal pNPACode As Short, ByVal pRevIntAmt As Decimal, ByVal pRevPrinAmt As Decimal, ByVal pWorkingDate As Date) As Boolean
        Dim mHOTransQuery As String

        Try

            ' Each update runs only for a positive amount. It adds that amount to reversamount on
            ' every matching open row and sets lastdateofrevers to the working date; for example,
            ' a reversamount of 200 plus a pRevIntAmt of 150 becomes 350.
            If pRevIntAmt > 0 Then
                mHOTransQuery = "update inpaprovisionmaster set lastdateofrevers='" & GetDateStringForSQL(pWorkingDate, False) & "',reversamount=" & GetIsNullForSQL() & "(reversamount,0) + " & pRevIntAmt & " where acno=" & pAcno & " and npanature=1 and " & GetIsNullForSQL() & "(status,0)<>9 and (isreversed=0 or isreversed is null) "

                ' Here only a positive pNPACode narrows the update, whereas the reading method
                ' filters on any non-zero code.
                If pNPACode > 0 Then
                    mHOTransQuery = mHOTransQuery & " and npacode=" & pNPACode
                End If

                ExecuteQuery(mHOTransQuery, True, 180)
            End If


            If pRevPrinAmt > 0 Then
                mHOTransQuery = "update inpaprovisionmaster set lastdateofrevers='" & GetDateStringForSQL(pWorkingDate, False) & "',reversamount=" & GetIsNullForSQL() & "(reversamount,0) + " & pRevPrinAmt & " where acno=" & pAcno & " and npanature=2 and " & GetIsNullForSQL() & "(status,0)<>9 and (isreversed=0 or isreversed is null)"

                If pNPACode > 0 Then
                    mHOTransQuery = mHOTransQuery & " and npacode=" & pNPACode
                End If

                ExecuteQuery(mHOTransQuery, True, 180)
            End If

            ' Stamping the account with the working date makes a later GetReverseInt_PrinProvAmt
            ' call for that same date return no rows for it, because its filter needs
            ' lastnpaprovrevdate to be earlier than the working date.
            If pRevIntAmt > 0 Or pRevPrinAmt > 0 Then
                mHOTransQuery = "update accountmaster set lastnpaprovrevdate='" & GetDateStringForSQL(pWorkingDate, False) & "' where acno=" & pAcno
                ExecuteQuery(mHOTransQuery, True, 180)
            End If

            UpdateReverseAmtWhenCredit = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateReverseAmtWhenCredit", gModuleName, True)
        End Try
    End Function

    Public Function UpdateStatusWhenReversed(ByVal pAcno As Double, ByVal pNPACode As Short, ByVal pBranchCode As Integer, ByVal pWorkingDate As Date) As Boolean
        Dim mQuery As String

        Try
            ' Setting isreversed to 1 removes these rows from the open set that the other two
            ' methods read. togeneratevoucher is set to 1 in the same statement.
            mQuery = "update inpaprovisionmaster set isreversed=1,togeneratevoucher=1" & _
                    " where acno=" & pAcno & " and npanature=1 and " & GetIsNullForSQL() & "(status,0)<>9 and (isreversed=0 or isreversed is null)"

            If pNPACode > 0 Then
                mQuery = mQuery & " and npacode=" & pNPACode
            End If

            ExecuteQuery(mQuery, True, 180)


            mQuery = "update inpaprovisionmaster set status=9" & _
                    " where acno=" & pAcno & " and npanature=2 and " & _
                    GetIsNullForSQL() & "(status,0)<>9"

            ' The same marking is applied to the npanature 2 rows, and a pNPACode above zero again
            ' limits it to one code.
            mQuery = "update inpaprovisionmaster set isreversed=1,togeneratevoucher=1" & _
                        " where acno=" & pAcno & " and npanature=2 and " & GetIsNullForSQL() & "(status,0)<>9 and (isreversed=0 or isreversed is null)"

            If pNPACode > 0 Then
                mQuery = mQuery & " and npacode=" & pNPACode
            End If

            ExecuteQuery(mQuery, True, 180)


            UpdateStatusWhenReversed = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateStatusWhenReversed", gModuleName, True)
        End Try
    End Function
End Class
