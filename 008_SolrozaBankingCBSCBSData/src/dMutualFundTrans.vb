''' <summary>
''' Reads and saves mutual fund transactions in MutualFundTrans and lists the purchases a client
''' holds that are available to sell. GetRecord fetches by Auto, adding TrnDate only when a date is
''' given, or runs a supplied query instead. InsertUpdateRecord numbers added rows from
''' GetNextAutoNo before UpdateDataTable saves them.
''' </summary>
Public Class dMutualFundTrans
    Inherits DataCommon
    Const TableName As String = "MutualFundTrans"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMutualFundTrans"

    Public Function GetRecord(ByVal pAuto As Integer, ByVal mTrnDate As Object, Optional ByVal strSQL As String = "") As DataTable
        Try
            Dim sSql As String
            If Not IsNothing(strSQL) AndAlso strSQL <> "" Then
                sSql = strSQL
            Else
                sSql = GetSelectQuery(TableName) & " where Auto = " & pAuto & _
                    IIf(IsNothing(mTrnDate), "", " and TrnDate ='" & GetDateStringForSQL(mTrnDate, False) & "'")
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim nAuto As Integer
            Dim row As DataRow
            For Each row In dt.Rows
                If row.RowState = DataRowState.Added Then
                    If nAuto = 0 Then
                        ' The next number is read only for the first added row, and the rest count
                        ' on from it.
                        nAuto = GetNextAutoNo(TableName)
                    End If
                    row("Auto") = nAuto
                    nAuto = nAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetAvailableFundForSell(ByVal pDPID As String, ByVal pClientId As Double, ByVal pFundCode As Integer, _
    ByVal pSchemeCode As Integer, _
    Optional ByVal pAuthorised As Integer = 1, Optional ByVal pStatus As Integer = 0) As DataTable
        Try

            Dim mCultureName As String = ""
            Dim mCulture As System.Globalization.CultureInfo
            ' The current UI culture name is passed to GetSubQueryForLang. Its result, aliased
            ' MFMaster, supplies the fund code and DESCR that are matched against each scheme's
            ' SUBTYPE.
            mCulture = System.Threading.Thread.CurrentThread.CurrentUICulture
            mCultureName = mCulture.TextInfo.CultureName
            mCulture = Nothing

            ' Only purchases (CRDR 1) are listed, with authorised and status defaulting to 1 and 0
            ' and nulls read as 0. A fund or scheme code of 0 drops that filter, so fund 3 with
            ' scheme 0 lists every scheme of fund 3, ordered by fund and then scheme.
            Return OpenDataTable("select A.Auto, " & _
            "MFMaster.DESCR AS FUNDNAME, B.DESCRIPTIOIN AS SCHEMENAME, " & _
            "FACEVALUE, TRNDATE AS PURCHASEDATE, " & _
            "AMOUNT from MutualFundTrans A, MFScheme B , " & GetSubQueryForLang("MFMaster", mCultureName) & " WHERE A.SCHEME = B.CODE " & _
            "AND B.SUBTYPE = MFMaster.CODE AND A.CRDR = 1 AND " & GetIsNullForSQL() & _
        "(A.AUTHORISED,0) = " & pAuthorised & " AND " & GetIsNullForSQL() & _
            "(A.STATUS,0) = " & _
            pStatus & " and a.dpid = '" & Replace(pDPID, "'", "''") & "' and a.clientid = " & pClientId & _
            IIf(pFundCode <> 0, " And MFMaster.code = " & pFundCode, "") & IIf(pSchemeCode <> 0, " And b.code = " & pSchemeCode, "") & "  order by MFMaster.code, b.code", "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAvailableFundForSell", gModuleName, True)
        End Try
    End Function

End Class

'********************************End of Class dMutualFundTrans********************************************
