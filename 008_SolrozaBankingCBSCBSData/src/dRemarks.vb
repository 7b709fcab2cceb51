' Manages account remarks in the remarks table: reading one by branch and Auto, saving edited
' rows, listing an account's active remarks, deleting them, and rebuilding a system-generated
' class of remarks. A remark is active when its status is null or 0, and a depositnumber above 0
' narrows a list to one deposit. On Oracle, the Auto key of new rows comes from the SEQ_Remarks
' sequence before UpdateDataTable writes them. GenerateNoFrillsRemarks rewrites all type 103
' remarks in one SQL Server batch.
Option Strict Off

Imports System.Configuration
Imports Solroza.Banking.CBS.Enums
Public Class dRemarks : Inherits DataCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRemarks"
    Private Const TableName As String = "remarks"

    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal auto_Renamed As Integer, _
                            Optional ByRef sQuery As Object = Nothing) As DataTable
        'Purpose: Opens a recordset and returns it
        Dim sSQl As String
        Try
            ' Given sQuery, that text is run as is, and the branch and Auto arguments are ignored.
            If IsNothing(sQuery) Then
                sSQl = "Select " & dbHelper.GetFieldNames(TableName) & " from remarks" & _
                        " where branchcode=" & pBranchCode & _
                        " and Auto = " & auto_Renamed
            Else
                sSQl = sQuery
            End If
            GetRecord = Me.OpenDataTable(sSQl, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        'this will insert or update a record
        Try
            Dim i As Int16
            For i = 0 To rs.Rows.Count - 1
                If rs.Rows(i).RowState = DataRowState.Added Then
                    ' Outside Oracle, Auto is left unset here, so a new row keeps whatever the row
                    ' or the database supplies.
                    If Me.DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                        rs.Rows(i)("Auto") = Me.GetNextSequenceValue("SEQ_Remarks")
                    End If
                End If
            Next
            InsertUpdateRecord = Me.UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetList(ByVal AcNo As Double, ByVal SerialNumber As Int16) As DataTable
        Dim sSQl As String
        Try
            sSQl = "select auto, branchcode, acno, remarks, type, status, depositnumber" & _
                    " from remarks where  (status is null Or status = 0)" & _
                    " and acno = " & AcNo
            ' A SerialNumber of 0 or less leaves out the depositnumber filter, so remarks for
            ' every deposit of the account are listed.
            If SerialNumber > 0 Then
                sSQl = sSQl & " and depositnumber=" & SerialNumber
            End If
            ' Appending an empty string turns a missing BankShortName setting into an empty
            ' string, so the comparison fails instead of throwing. The extra certificate rows are
            ' added only when no deposit is selected.
            If SerialNumber = 0 AndAlso (CType(ConfigurationManager.AppSettings("BankShortName"), String) & "").ToUpper() = "LANLAZO" Then
                ' The unioned select must give the same seven columns in the same order as the
                ' first select. Each type 1 certificate maturing on or after the bank working date
                ' becomes a pseudo remark with Auto 99999999, which places it after ordinary
                ' remarks in the order by auto. Style 103 of convert formats the date as
                ' dd/mm/yyyy.
                sSQl = sSQl & " union all select 99999999 as Auto,0 as branchcode,acno,'NSC:' + Certifrom + ' Maturing On ' + convert(varchar(10),maturitydate,103) as remarks" & _
                                     " ,1 as type ,status,0 as depositnumber from govtcertsecurity where acno = " & AcNo & " and type = 1 and maturitydate >=(select workingdate from bankparameters) "
            End If
            sSQl = sSQl & " order by auto"
            GetList = Me.OpenDataTable(sSQl, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function GetListDisplay(ByVal AcNo As Double, ByVal SerialNumber As Int16) As DataTable
        Dim sSQl As String
        Dim lCultureInfo As System.Globalization.CultureInfo
        Dim lCultureCode As String = ""
        Try
            ' The UI culture name is uppercased and matched against the uppercased langid, so
            ' en-US finds descriptions stored as EN-US.
            lCultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            lCultureCode = lCultureInfo.TextInfo.CultureName
            sSQl = " select auto, branchcode, acno, remarks, type, status, depositnumber,rt.descr as typedesc " & _
                    " from remarks left outer join RemarkTypes rt on type =rt.code and Upper(rt.langid)='" & lCultureCode.ToUpper() & "' where  (status is null Or status = 0)" & _
                    " and acno = " & AcNo
            If SerialNumber > 0 Then
                sSQl = sSQl & " and depositnumber=" & SerialNumber
            End If
            sSQl = sSQl & " order by auto"
            GetListDisplay = Me.OpenDataTable(sSQl, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    Public Function RemoveContents(ByVal AcnoID As Double, ByVal SerialNumber As Int16) As Boolean
        Dim rsTemp As DataTable
        Dim sSQl As String
        rsTemp = New DataTable
        Try
            ' Deletes every remark of the account with this exact deposit number, active or not. A
            ' depositnumber of 0 removes only rows stored with 0.
            sSQl = " delete from remarks where acno = " & AcnoID & " and depositnumber = " & SerialNumber
            Me.ExecuteQuery(sSQl)

            ' True means only that no exception occurred, not that any row was deleted.
            RemoveContents = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName, True)
        End Try
    End Function

    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Dim rsTemp As DataTable
        Dim sSQl As String
        rsTemp = New DataTable
        Try
            sSQl = " delete from remarks where branchcode=" & pBranchCode & " and auto=" & lgAuto
            Me.ExecuteQuery(sSQl)
            DeleteRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetListOfAllFieldsForAccount(ByVal pAcNo As Int64) As DataTable
        Dim sSQl As String
        Try
            ' Unlike GetList, no status or deposit filter applies here, so inactive remarks are
            ' included.
            sSQl = "Select " & dbHelper.GetFieldNames("Remarks") & _
            " from Remarks where AcNo=" & pAcNo
            Return Me.OpenDataTable(sSQl, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListAllFields", gModuleName, True)
        End Try
    End Function

    Public Function GenerateNoFrillsRemarks(ByVal workingDate As DateTime, ByVal TerminalId As Int32) As Boolean
        Dim sSQL As New System.Text.StringBuilder()
        Dim rsTemp As DataTable
        Dim topValue, auxtable As String
        auxtable = ""
        Try
            ' Other database types run nothing, and the function returns its default, False.
            If Me.DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The temp table name joins the 12-hour time, a random number from 0 to 999 and
                ' the terminal id to keep concurrent runs apart. For example, at 14:05:09 with
                ' random 437 and terminal 12 the name is #nofrillacs02050943712.
                auxtable = "#nofrillacs" & Now.ToString("hhmmss") & Int(Rnd() * 1000) & TerminalId
                ' All earlier type 103 remarks are removed first, so each run rebuilds them from
                ' scratch rather than adding duplicates.
                sSQL.Append(" delete from remarks where type=103 ;")
                ' Collects savings accounts (basetype 2) opened more than 30 days before
                ' workingDate whose account type has AcOpenWithoutKYC 2 and AllowedToOpenOnlyOneAc
                ' 1.
                sSQL.Append(" select customernumber,acno,branchcode into " & auxtable & " from accounts where basetype=2  and dateadd(d,30,openingdate)  < '" & Me.GetDateStringForSQL(workingDate) & "' ")
                sSQL.Append(" and actype in (select code from accounttype where AcOpenWithoutKYC=2 and AllowedToOpenOnlyOneAc=1); ")
                ' The insert has no column list, so the six values must follow the remarks column
                ' order. This first insert flags the no-frills account when its customer holds
                ' another basetype 2 account whose type has AcOpenWithoutKYC null or 0.
                sSQL.Append(" insert into remarks select t.branchcode,t.acno,0,'No-Frills Account having other saving accounts.',103,0  from " & auxtable & " t ")
                sSQL.Append(" where exists (select 1 from accounts a inner join accounttype at on a.basetype=2 and a.basetype = at.basetype and a.actype = at.code ")
                sSQL.Append(" and a.currencycode = at.currencycode and isnull(at.AcOpenWithoutKYC,0) =0 where a.customernumber = t.customernumber and a.acno <> t.acno) ; ")

                ' The second insert flags each of those other accounts instead, naming the
                ' no-frills account number in the text.
                sSQL.Append(" insert into remarks select ")
                sSQL.Append(" a.branchcode,a.acno,0,'Having No-Frills Saving accounts-' + cast(t.acno as nvarchar),103,0 from accounts a ")
                sSQL.Append(" inner join accounttype at on a.basetype=2 and a.basetype = at.basetype and a.actype = at.code ")
                sSQL.Append(" and a.currencycode = at.currencycode and isnull(at.AcOpenWithoutKYC,0) =0  ")
                sSQL.Append(" inner join " & auxtable & " t on a.customernumber = t.customernumber and a.acno <> t.acno ")

                ' True when ExecuteQuery returns a non-zero value for the whole batch.
                GenerateNoFrillsRemarks = (Me.ExecuteQuery(sSQL.ToString()) <> 0)

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateNoFrillsRemarks", gModuleName, True)
        End Try
    End Function

End Class
