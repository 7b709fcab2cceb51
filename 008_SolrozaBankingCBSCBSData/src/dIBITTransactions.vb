' Stores and retrieves IBITTransactions rows, keyed by branch, transaction date and a per-branch,
' per-date Auto number. It also supplies the lists used at each stage of a row's processing. A new
' row receives its Auto in InsertUpdateRecord before saving. Day-end processing reads authorised
' rows not yet marked through GetDayEndListForEntryGenAndMarking and then flags each one with
' UpdateDayEndIndicator. Only flagged rows (dayendind=1) appear in the responding-branch lists of
' GetListForResp and in authorisation modes 3 and 4. Those two split on whether respdate is still
' null or already filled.
Imports System.Data.OracleClient

Public Class dIBITTransactions
    Inherits Solroza.Banking.CBS.CBSData.DataCommon

#Region "Constants"
    Protected Const gModuleName As String = "dIBITTransactions"
#End Region

#Region "Functions"
    ''' <summary>
    ''' Fetches one row by its three-part key, or runs the caller's query instead. Unlike the other
    ''' methods, exceptions here are not wrapped by LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pTrnDate As Date, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As System.Data.DataTable
        Dim iQuery As String
        If IsNothing(sQuery) = True Then
            iQuery = dbHelper.GetSelectQuery("IBITTransactions")
            iQuery = iQuery & " where branchcode=" & pBranchCode & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "' and Auto=" & pAuto
        Else
            iQuery = sQuery
        End If
        Return OpenDataTable(iQuery, "IBITTransactions", True)
    End Function      'gets a particular record
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            ' Only the first row is examined, and its Auto is assigned only when it is newly
            ' added. An existing row keeps its key on update.
            If rs.Rows(0).RowState = DataRowState.Added Then
                ' Auto is numbered separately for each branch and date, so the same value can
                ' occur under another branch or day.
                rs.Rows(0).Item("Auto") = GetNextAutoID(rs.Rows(0).Item("BranchCode"), rs.Rows(0).Item("TrnDate"))
            End If

            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function    'adds / updates a record
    Private Function GetNextAutoID(ByVal pBranchID As Integer, pTrnDate As Date) As Integer
        Try
            Dim iQuery As String
            Dim pAuto As Integer
            ' The null substitution makes the first row of a branch and date get 0+1 = 1. If the
            ' current maximum is 5, the result is 6.
            iQuery = "select " & GetIsNullForSQL() & "(MAX(Auto), 0) + 1 as NewValue from IBITTransactions where BranchCode = " & pBranchID & " and trndate='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"

            pAuto = CInt(ExecuteScalar(iQuery, True))
            ' Keeps 1 as the lowest number even if the scalar came back as 0.
            If pAuto = 0 Then pAuto = 1
            Return pAuto
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoID", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Serves only pInd 3 and 4 and returns Nothing for any other value. It lists authorised,
    ''' day-end-flagged rows raised by branch pOBranchCode for responding branch pBranchCode that
    ''' have no respdate yet and are not yet rauthorised.
    ''' </summary>
    Public Function GetListForResp(ByVal pInd As Int16, ByVal pIBITItemCode As Int16, ByVal pOBranchCode As Integer, ByVal pOTrnDate As Date, ByVal pWorkingDate As Date, ByVal pBranchCode As Integer) As DataTable
        Dim iQuery As String
        Try
            If pInd = 3 Or pInd = 4 Then
                iQuery = "select i.auto,i.trndate,i.branchcode,i.oacno,a.name,im.alphacode " & _
                        "as ibititemdesc,i.amount,i.oparticulars,i.oreferencenumber,u.alphacode as opr,i.ibititemcode " & _
                        "from ibittransactions i,accounts a,ibititem im,users u where " & _
                        "i.oacno=a.acno and i.ibititemcode=im.code and i.operator=u.code " & _
                        "and " & GetIsNullForSQL() & "(i.status,0)<>9 and i.authorised=1 and " & _
                        "i.respdate is null and (i.rauthorised=0 or i.rauthorised is null) " & _
                        "and i.dayendind=1 and i.branchcode=" & pOBranchCode
                iQuery = iQuery & " and i.respbrcode=" & pBranchCode
                ' An item code of 0 or less means all items.
                If pIBITItemCode > 0 Then iQuery = iQuery & " and i.ibititemcode=" & pIBITItemCode
                If pInd = 3 Then
                    iQuery = iQuery & " and i.crdr<4"        'CREDIT
                Else
                    iQuery = iQuery & " and i.crdr>3"         'DEBIT
                End If
                ' The date filter is added only when a date was given; the default Date value
                ' lists every date.
                If IsDate(pOTrnDate) = True And pOTrnDate <> Nothing Then iQuery = iQuery & " and i.trndate='" & pOTrnDate.ToString(SQLDATEFORMAT(False)) & "'"
                Return OpenDataTable(iQuery, "IBITRespList", True)
            End If
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForResp", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Mode 1 lists unauthorised debit rows (crdr&gt;3) and mode 2 unauthorised credit rows
    ''' (crdr&lt;4). Both are for the originating branch and date, and both skip status 9 and rows
    ''' with a null or 0 authorised flag excluded.
    ''' </summary>
    Public Function GetListForAuthorisation(ByVal pInd As Int16, ByVal pTrnDate As Date, ByVal pBranchCode As Integer) As DataTable
        Dim iQuery As String = ""
        Try

            If pInd = 1 Then
                iQuery = "select i.auto,i.trndate,i.branchcode,i.oacno,a.name,im.alphacode " & _
                      "as ibititemdesc,i.amount,i.oparticulars,i.oreferencenumber,u.alphacode as opr,i.ibititemcode " & _
                      "from ibittransactions i,accounts a,ibititem im,users u where " & _
                      "i.oacno=a.acno and i.ibititemcode=im.code and i.operator=u.code " & _
                      "and " & GetIsNullForSQL() & "(i.status,0)<>9 and (i.authorised=0 or i.authorised is null) " & _
                      " and i.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                      "and i.branchcode=" & pBranchCode & " and i.crdr>3"
            End If

            If pInd = 2 Then
                iQuery = "select i.auto,i.trndate,i.branchcode,i.oacno,a.name,im.alphacode " & _
                      "as ibititemdesc,i.amount,i.oparticulars,i.oreferencenumber,u.alphacode as opr,i.ibititemcode " & _
                      "from ibittransactions i,accounts a,ibititem im,users u where " & _
                      "i.oacno=a.acno and i.ibititemcode=im.code and i.operator=u.code " & _
                      "and " & GetIsNullForSQL() & "(i.status,0)<>9 and (i.authorised=0 or i.authorised is null) " & _
                      " and i.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                      "and i.branchcode=" & pBranchCode & " and i.crdr<4"
            End If

            ' Mode 3 (credit) and mode 4 (debit) select the responding branch's second
            ' authorisation. The first authorisation must be done, the row must be day-end
            ' flagged, respdate must be filled, and rauthorised must still be 0 or null.
            If pInd = 3 Then
                iQuery = "select i.auto,i.trndate,i.branchcode,i.oacno,a.name,im.alphacode " & _
                         "as ibititemdesc,i.amount,i.oparticulars,i.oreferencenumber,u.alphacode as opr,i.ibititemcode " & _
                         "from ibittransactions i,accounts a,ibititem im,users u where " & _
                         "i.oacno=a.acno and i.ibititemcode=im.code and i.operator=u.code " & _
                         "and " & GetIsNullForSQL() & "(i.status,0)<>9 and i.authorised=1 and " & _
                         "(i.rauthorised=0 or i.rauthorised is null)" & _
                         " and i.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                         "and i.respbrcode=" & pBranchCode & " and i.crdr<4" & _
                         " and i.dayendind=1 and i.respdate is not null"
            End If

            If pInd = 4 Then
                iQuery = "select i.auto,i.trndate,i.branchcode,i.oacno,a.name,im.alphacode " & _
                         "as ibititemdesc,i.amount,i.oparticulars,i.oreferencenumber,u.alphacode as opr,i.ibititemcode " & _
                         "from ibittransactions i,accounts a,ibititem im,users u where " & _
                         "i.oacno=a.acno and i.ibititemcode=im.code and i.operator=u.code " & _
                         "and " & GetIsNullForSQL() & "(i.status,0)<>9 and i.authorised=1 and " & _
                         "(i.rauthorised=0 or i.rauthorised is null) " & _
                         " and i.trndate='" & GetDateStringForSQL(pTrnDate, False) & "' " & _
                         "and i.respbrcode=" & pBranchCode & " and i.crdr>3" & _
                         " and i.dayendind=1 and i.respdate is not null "
            End If

            ' Any pInd outside 1 to 4 leaves the query empty. The function then ends without a
            ' Return and yields Nothing.
            If iQuery <> "" Then
                Return OpenDataTable(iQuery, "IBITAuthoList", True)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Gathers authorised, not yet day-end-flagged rows with no respdate, for both debit and
    ''' credit. Each row carries two looked-up accounts in the transaction's currency. For debits,
    ''' HOAcno is an ibithoaccounts entry with crdr 2 and RespAcno is a GL account of nature 36 run
    ''' by the responding branch. Credits use crdr 1 and nature 37.
    ''' </summary>
    Public Function GetDayEndListForEntryGenAndMarking(ByVal pWorkingDate As Date) As DataTable
        Dim iQuery As String = ""
        Dim rsTemp As DataTable
        Try
            'CURRENCY OF TRANS AND HOACNO SHOULD BE SAME
            If DBType = Enums.EnumClass.DataBaseTypeEnum.Oracle Then
                ' On Oracle, rownum < 2 takes the first matching account, and the currency
                ' comparison ignores case. When no account matches, the column comes back null.
                iQuery = "Select I.Auto,I.TrnDate,I.OAcno,I.BranchCode,I.RespBrCode,I.CrDr,I.Amount," & _
                    "(select i1.acno from ibithoaccounts i1,accounts a where i1.acno=a.acno " & _
                    "And UPPER(a.currencycode)=UPPER(i.currencycode) and i1.crdr=2 and rownum < 2) HOAcno," & _
                    "(select g.acno from accounts a1,glpl g where a1.acno=g.acno " & _
                    "and UPPER(a1.currencycode)=UPPER(i.currencycode) " & _
                    "and g.accountnature=36 and g.operatedbybranchcode=i.respbrcode and rownum < 2) " & _
                    "RespAcno From IBITTransactions I Where nvl(I.Status,0)<>9 And I.Authorised=1 And (I.DayEndInd = 0 or I.DayEndInd is NULL) And I.RespDate Is " & _
                    "NULL And I.CrDr>3 Union All  " & _
                    "Select I.Auto,I.TrnDate,I.OAcno,I.BranchCode,I.RespBrCode,I.CrDr,I.Amount," & _
                    "(select i1.acno from ibithoaccounts i1,accounts a where i1.acno=a.acno " & _
                    "And UPPER(a.currencycode)=UPPER(i.currencycode) " & _
                    "and i1.crdr=1 and rownum < 2) HOAcno, " & _
                    "(select g.acno from accounts a1,glpl g where a1.acno=g.acno " & _
                    "and UPPER(a1.currencycode)=UPPER(i.currencycode) " & _
                    "and g.accountnature=37 and g.operatedbybranchcode=i.respbrcode and rownum < 2) " & _
                    "RespAcno From IBITTransactions I Where nvl(I.Status,0)<>9 And I.Authorised=1 And (I.DayEndInd = 0 or I.DayEndInd is NULL) And I.RespDate Is NULL And I.CrDr<4"
            Else
                ' On other databases, top 1 picks the account, and currencies are compared without
                ' UPPER.
                iQuery = "Select I.Auto,I.TrnDate,I.OAcno,I.BranchCode,I.RespBrCode,I.CrDr,I.Amount," & _
                    "HOAcno=(select top 1 i1.acno from ibithoaccounts i1,accounts a where i1.acno=a.acno And a.currencycode=i.currencycode and i1.crdr=2), " & _
                    "RespAcno=(select top 1 g.acno from accounts a1,glpl g where a1.acno=g.acno and a1.currencycode=i.currencycode and g.accountnature=36 and g.operatedbybranchcode=i.respbrcode)" & _
                    " From IBITTransactions I Where IsNull(I.Status,0)<>9 And I.Authorised=1 And (I.DayEndInd = 0 or I.DayEndInd is NULL) And I.RespDate Is NULL And I.CrDr>3" & _
                    " Union All " & _
                    "Select I.Auto,I.TrnDate,I.OAcno,I.BranchCode,I.RespBrCode,I.CrDr,I.Amount," & _
                    "HOAcno=(select top 1 i1.acno from ibithoaccounts i1,accounts a where i1.acno=a.acno And a.currencycode=i.currencycode and i1.crdr=1)," & _
                    "RespAcno=(select top 1 g.acno from accounts a1,glpl g where a1.acno=g.acno and a1.currencycode=i.currencycode and g.accountnature=37 and g.operatedbybranchcode=i.respbrcode)" & _
                    " From IBITTransactions I Where IsNull(I.Status,0)<>9 And I.Authorised=1 And (I.DayEndInd = 0 or I.DayEndInd is NULL) And I.RespDate Is NULL And I.CrDr<4"
            End If

            rsTemp = OpenDataTable(iQuery, "DayEndList", True)

            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDayEndListForEntryGenAndMarking", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Marks one transaction, identified by its full key, as day-end processed. This removes it
    ''' from the day-end list and makes it eligible for GetListForResp.
    ''' </summary>
    Public Function UpdateDayEndIndicator(ByVal pAuto As Int32, ByVal pTrnDate As DateTime, ByVal pBranchCode As Int32) As Boolean
        Try
            Dim iQuery As String
            iQuery = "update ibittransactions set dayendind=1 where auto=" & pAuto & " and branchcode=" & pBranchCode & " and trndate='" & GetDateStringForSQL(pTrnDate, False) & "'"
            ExecuteQuery(iQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDayEndIndicator", gModuleName, True)
        End Try
    End Function
#End Region

End Class
