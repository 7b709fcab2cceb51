''' <summary>
''' Reads, saves and lists rows of the LegacyBalance table, which hold a per-account balance entry
''' with an Authorised flag. GetListForAuthorisation lists rows not yet authorised, and
''' GetListForExport lists authorised rows entered on one date together with account data and region
''' dates. In both list methods a branch code of 9999 removes the branch filter. On Oracle,
''' InsertUpdateRecord fills the Auto key of each new row from a sequence before saving.
''' </summary>
Public Class dLegacyBalance
    Inherits DataCommon
    Const TableName As String = "LegacyBalance"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLegacyBalance"

#Region "Basic Stuffs"

    ''' <summary>
    ''' The BranchCode parameter is not used by the default query, which filters only on AcNo.
    ''' Because sQuery is ByRef, the built query is written back to the caller.
    ''' </summary>
    Public Function GetRecord(ByVal Acno As Double, ByVal BranchCode As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE AcNo = " & Acno
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Only Oracle rows in Added state get Auto from the SEQ_LegacyBalance sequence, one call per
    ''' row; on other databases Auto is left for the save to supply. The rows are then saved through
    ''' UpdateDataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim dr As DataRow

            If Me.DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                For Each dr In dt.Rows
                    If dr.RowState = DataRowState.Added Then
                        dr("Auto") = Me.GetNextSequenceValue("SEQ_LegacyBalance")
                    End If
                Next
            End If
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' A row counts as unauthorised when Authorised is null or 0. Rows come oldest entry first by
    ''' date and time, then by account number.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pBranchCode As Integer) As DataTable
        Try
            Dim sSql As String
            If pBranchCode <> 9999 Then
                sSql = dbHelper.GetSelectQuery(TableName) & " WHERE " & GetIsNullForSQL() & "(Authorised,0) = 0 and BranchCode = " & pBranchCode & " Order by EntryDate, Entrytime, Acno"
            Else
                sSql = dbHelper.GetSelectQuery(TableName) & " WHERE " & GetIsNullForSQL() & "(Authorised,0) = 0 Order by EntryDate, Entrytime, Acno"
            End If
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try
    End Function

#End Region

#Region "Special Purpose"

    ''' <summary>
    ''' ACCOUNTS and ACCOUNTMASTER are inner-joined on ACNO, so legacy rows without both are left
    ''' out. The three REGIONDATEMST outer joins add a region date for the balance, last card
    ''' transaction and last operation dates, which is null when no matching date row exists. pDate
    ''' goes through CDate and is formatted with SQLDATEFORMAT(False) for the ENTRYDATE comparison,
    ''' and only rows with Authorised = 1 are included.
    ''' </summary>
    Public Function GetListForExport(ByVal pBranchCode As Integer, ByVal pDate As Object) As DataTable
        Try
            Dim sSql As String

            ' The branch filter is applied to ACCOUNTS.BRANCHCODE, the account's branch, not to
            ' any column of LegacyBalance.
            If pBranchCode <> 9999 Then
                sSql = "SELECT A.ACNO, A.BALANCEDATE " _
                    & ", R1.REGIONDATE AS RGNBALANCEDATE" _
                    & ", A.SYSTEMBALANCE AS CBSBALANCE" _
                    & ", A.BALANCE AS CARDBALANCE" _
                    & ", A.LASTTRNDATE AS CARDLASTTRNDATE" _
                    & ", R2.REGIONDATE AS RGNCARDLASTTRNDATE" _
                    & ", A.PHOTO, A.SIGNATURE" _
                    & ", A.NAME AS WRONGNAME" _
                    & ", A.JOINTGUARDIAN, A.ACCLOSE, A.FREEZ, A.PARTICULARS" _
                    & ", A.PARTICULARS1, B.NAME, B.CURRENCYCODE" _
                    & ", C.LASTOPERATIONDATE" _
                    & ", R3.REGIONDATE AS RGNLASTOPDATE FROM LEGACYBALANCE A" _
                    & " LEFT OUTER JOIN REGIONDATEMST R1 ON A.BALANCEDATE = R1.ENGLISHDATE" _
                    & " LEFT OUTER JOIN REGIONDATEMST R2 ON R2.ENGLISHDATE = A.LASTTRNDATE" _
                    & " , ACCOUNTS B, ACCOUNTMASTER C" _
                    & " LEFT OUTER JOIN REGIONDATEMST R3 ON R3.ENGLISHDATE = C.LASTOPERATIONDATE " _
                    & " WHERE A.ACNO = B.ACNO AND B.ACNO = C.ACNO AND " _
                    & GetIsNullForSQL() & "(A.AUTHORISED,0) = 1 AND A.ENTRYDATE = '" _
                    & CDate(pDate).ToString(SQLDATEFORMAT(False)) _
                    & "' AND B.BRANCHCODE = " & pBranchCode _
                    & " ORDER BY A.ACNO"
            Else
                ' Branch code 9999 runs the same query with no branch condition, covering all
                ' branches.
                sSql = "SELECT A.ACNO, A.BALANCEDATE " _
                    & ", R1.REGIONDATE AS RGNBALANCEDATE" _
                    & ", A.SYSTEMBALANCE AS CBSBALANCE" _
                    & ", A.BALANCE AS CARDBALANCE" _
                    & ", A.LASTTRNDATE AS CARDLASTTRNDATE" _
                    & ", R2.REGIONDATE AS RGNCARDLASTTRNDATE" _
                    & ", A.PHOTO, A.SIGNATURE" _
                    & ", A.NAME AS WRONGNAME" _
                    & ", A.JOINTGUARDIAN, A.ACCLOSE, A.FREEZ, A.PARTICULARS" _
                    & ", A.PARTICULARS1, B.NAME, B.CURRENCYCODE" _
                    & ", C.LASTOPERATIONDATE" _
                    & ", R3.REGIONDATE AS RGNLASTOPDATE FROM LEGACYBALANCE A" _
                    & " LEFT OUTER JOIN REGIONDATEMST R1 ON A.BALANCEDATE = R1.ENGLISHDATE" _
                    & " LEFT OUTER JOIN REGIONDATEMST R2 ON R2.ENGLISHDATE = A.LASTTRNDATE" _
                    & " , ACCOUNTS B, ACCOUNTMASTER C" _
                    & " LEFT OUTER JOIN REGIONDATEMST R3 ON R3.ENGLISHDATE = C.LASTOPERATIONDATE " _
                    & " WHERE A.ACNO = B.ACNO AND B.ACNO = C.ACNO AND " _
                    & GetIsNullForSQL() & "(A.AUTHORISED,0) = 1 AND A.ENTRYDATE = '" _
                    & CDate(pDate).ToString(SQLDATEFORMAT(False)) _
                    & "' ORDER BY A.ACNO"
            End If
            Return OpenDataTable(sSql, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForExport", gModuleName, True)
        End Try
    End Function

#End Region
End Class
