' Loads the account details that foreign-exchange processing needs as one DataTable, using one of
' two queries: GetPartyDetails for customer accounts and GetGLAccountDetails for general-ledger
' accounts. Both queries return the same column names in the same order. The GL query fills the
' customer-only fields with 0 or empty strings, so a caller can read either result the same way.
' Each method builds its SQL text, runs it through the inherited OpenDataTable under the
' ForexIFace table name, and wraps any failure with LANVOVEXError before rethrowing it.
Imports Solroza.Banking.CBS.Enums

Public Class dForexIFace
    Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name whenever a query in this class fails.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dForexIFace"
    ''' <summary>
    ''' Name given to the DataTable that both queries return, so either result comes back under the
    ''' same table name.
    ''' </summary>
    Protected Const TableName As String = "ForexIFace"


    ''' <summary>
    ''' Reads one customer account by number. It joins the customer, the account master balances,
    ''' the account codes, the account type, that type's parameters for the account's own branch,
    ''' and the currency. Only rows with basetype 2, 3 or 4 and authorised 0 qualify. All these
    ''' joins are inner, so an account missing any of those rows gives an empty table. The outer
    ''' join on OperationMode keeps accounts that have no mode, and reports the mode as an empty
    ''' string.
    ''' </summary>
    Public Function GetPartyDetails(ByVal pAcno As Double) As System.Data.DataTable
        Try
            Dim Query As String
            ' The two queries differ only in how the country-description subquery picks one row
            ' and names its column. Oracle needs rownum = 1 and a trailing alias; the other branch
            ' uses TOP 1 and the alias = expression form.
            If Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                Query = "select " & GetIsNullForSQL() & "(o.descr,'') as OperationMode,a.customernumber,a.branchcode,at.alphacode,a.acno,a.name,a.basetype,c.customertype as custtype, " & _
                                "c.basetype as custbasetype,a.actype,a.currencycode, cy.roundoff, " & _
                                 "am.clearbalance,am.pendingclg,am.draftclg, " & _
                                "c.expimpcode,c.expimpcode,c.exrbicode,c.imrbicode,a.eefcacurr,a.eefcaper, " & _
                                 "c.Title,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity, " & _
                                 "c.ResPin,c.EmailID,c.CellPhone,c.resphone1,c.resphone2,c.offphone1,c.offphone2,c.offfax,c.country," & _
                                 "a.status,a.isforexappl,a.combinedlimitflag, " & _
                                "(select descr from country where code=c.country and rownum = 1) countrydesc," & _
                                "ac.PassingIndicator as acpassingind,abr.WithdrawalPassing as actypebrpassingind " & _
                                "from accounts a  inner join customer c " & _
                                "on a.customernumber=c.code  inner join accountmaster am on a.acno=am.acno  inner join accountcodes ac on a.acno=ac.acno  inner join accounttype at on a.actype=at.code  inner join accounttypebranchparameters abr " & _
                                "on abr.code=at.code and abr.branchcode=a.branchcode  inner join currency cy on a.currencycode = cy.code  left outer join OperationMode o on a.OperationMode = o.code  " & _
                                "where a.basetype in (2,3,4) and a.authorised=0 and a.acno=" & pAcno
            Else
                Query = "select " & GetIsNullForSQL() & "(o.descr,'') as OperationMode,a.customernumber,a.branchcode,at.alphacode,a.acno,a.name,a.basetype,c.customertype as custtype, " & _
                              "c.basetype as custbasetype,a.actype,a.currencycode, cy.roundoff, " & _
                               "am.clearbalance,am.pendingclg,am.draftclg, " & _
                              "c.expimpcode,c.expimpcode,c.exrbicode,c.imrbicode,a.eefcacurr,a.eefcaper, " & _
                               "c.Title,c.ResAddress1,c.ResAddress2,c.ResAddress3,c.ResCity, " & _
                               "c.ResPin,c.EmailID,c.CellPhone,c.resphone1,c.resphone2,c.offphone1,c.offphone2,c.offfax,c.country," & _
                               "a.status,a.isforexappl,a.combinedlimitflag, " & _
                              "countrydesc=(select top 1 descr from country where code=c.country)," & _
                              "ac.PassingIndicator as acpassingind,abr.WithdrawalPassing as actypebrpassingind " & _
                              "from accounts a  inner join customer c " & _
                              "on a.customernumber=c.code  inner join accountmaster am on a.acno=am.acno  inner join accountcodes ac on a.acno=ac.acno  inner join accounttype at on a.actype=at.code  inner join accounttypebranchparameters abr " & _
                              "on abr.code=at.code and abr.branchcode=a.branchcode  inner join currency cy on a.currencycode = cy.code  left outer join OperationMode o on a.OperationMode = o.code  " & _
                              "where a.basetype in (2,3,4) and a.authorised=0 and a.acno=" & pAcno
            End If
            Return Me.OpenDataTable(Query, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Reads a general-ledger account (basetype 1) in the same column layout as GetPartyDetails.
    ''' The balance comes from branchglpl for the given branch, so one GL number can give a
    ''' different clearbalance per branch. For example, acno 5001 with pBranchCode 3 reads
    ''' closingbalance only from the branchglpl row for branch 3.
    ''' </summary>
    Public Function GetGLAccountDetails(ByVal pBranchCode As Integer, ByVal pAcno As Double) As System.Data.DataTable
        Try
            ' Customer-only fields are filled with 0 or empty strings, and isforexappl and
            ' combinedlimitflag are fixed at 1. The account type must carry the account's
            ' currency. Currency codes are compared through UPPER, so stored case differences do
            ' not drop the row.
            Dim Query As String = "select " & GetIsNullForSQL() & "(o.descr,'') as OperationMode,0 as customernumber,a.branchcode,at.alphacode,a.acno,a.name,a.basetype,0 as custtype, " & _
                                  "0 as custbasetype,a.actype,a.currencycode, cy.roundoff, " & _
                                  "g.closingbalance as  clearbalance,0 as pendingclg,0 as draftclg," & _
                                  " 0 as expimpcode,0 as expimpcode,0 as exrbicode,0 as imrbicode,'' as eefcacurr,0 as eefcaper, " & _
                                  "'' as Title,'' as ResAddress1,'' as ResAddress2,'' as ResAddress3,'' as ResCity, " & _
                                  "'' as ResPin,'' as EmailID,'' as CellPhone,'' as resphone1,'' as resphone2,'' as offphone1,'' as offphone2,'' as offfax,0 as country," & _
                                  "a.status,1 as isforexappl,1 as combinedlimitflag, '' as countrydesc,0 as acpassingind,0 as actypebrpassingind " & _
                                  " from accounts a  " & _
                                  "inner join branchglpl g on a.acno=g.acno  " & _
                                  "inner join accounttype at on a.actype=at.code " & _
                                  " and UPPER(a.currencycode)=UPPER(at.currencycode)  " & _
                                  "inner join currency cy on UPPER(a.currencycode) = UPPER(cy.code)  left outer join OperationMode o on a.OperationMode = o.code  " & _
                                "where a.basetype=1 and a.authorised=0 and a.acno=" & pAcno & " and g.branchcode=" & pBranchCode
            Return Me.OpenDataTable(Query, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLAccountDetails", gModuleName, True)
        End Try
    End Function

End Class
