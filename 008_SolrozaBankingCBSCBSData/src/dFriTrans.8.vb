' Adds two queries to the partial class. The first totals authorised DD remittance transactions
' for each branch, account and remitting branch, leaving out rows with an instrument status of 2
' or an already set transfer indicator. The second returns the next HO advice number for a branch.
' Neither method keeps any state between calls.
Imports Solroza.Banking.General
Imports Solroza.Banking.CBS.Enums.EnumClass

Partial Public Class dFriTrans
    Inherits DataCommon

    Public Function OFFLINEDDTRFTOHO() As DataTable

        Try
            Dim SQry As String

            ' The Oracle and other-database queries differ only in nvl versus isnull, so any
            ' change to one must be made to the other as well.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' A null InstrumentStatus or fritransindicator counts as 0, so such rows are
                ' included. Two DD rows of 100 and 250 with the same branch, account and remitting
                ' branch come back as one row with TotalAmt 350. Remitting branches missing from
                ' branchmaster are dropped.
                SQry = " select d.branchcode,t.rembranchcode,d.Acno,sum(d.amount) as TotalAmt " &
                    "from trnremitdetails t,dailytransactions d " &
                    "where    nvl(t.InstrumentStatus,0)<>2 and t.auto =d.auto and t.trndate=d.trndate and  subtrcode = 'DD' " &
                    "and rembranchcode in(select code from branchmaster ) " &
                    "and d.authorised = 1 " &
                    "and d.status = 0 " &
                    "and nvl(fritransindicator, 0) < 1 " &
                    "group by d.Branchcode,d.Acno,rembranchcode " &
                    "order by d.Acno ,d.Branchcode"
            Else
                SQry = " select d.branchcode,t.rembranchcode,d.Acno,sum(d.amount) as TotalAmt " &
                    "from trnremitdetails t,dailytransactions d " &
                    "where isnull(t.InstrumentStatus,0)<>2 and t.auto =d.auto and t.trndate=d.trndate and  subtrcode = 'DD' " &
                    "and rembranchcode in(select code from branchmaster ) " &
                    "and d.authorised = 1 " &
                    "and d.status = 0 " &
                    "and isnull(fritransindicator, 0) < 1 " &
                    "group by d.Branchcode,d.Acno,rembranchcode " &
                    "order by d.Acno ,d.Branchcode"
            End If

            Return OpenDataTable(SQry, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OFFLINEDDTRFTOHO", gModuleName, True)

        End Try

    End Function

    Public Function GetAdviceNumber(ByVal pBrCode As Integer) As Integer

        Try
            Dim objValue As Object

            ' The number is the highest HO advice number at the branch plus one. If the highest is
            ' 41 the result is 42, and a branch with no HO rows gets 0 + 1 = 1.
            objValue = ExecuteScalar("select " & GetIsNullForSQL() & "(max(advicenumber),0) + 1 from trnRemitDetails " &
                                        "where subtrcode = 'HO' and branchcode = " & pBrCode, True)

            ' The result is 0 only when the scalar call returns Nothing. A successful query always
            ' yields at least 1.
            If IsNothing(objValue) Then
                GetAdviceNumber = 0
            Else
                GetAdviceNumber = CInt(objValue)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdviceNumber", gModuleName, True)
        End Try

    End Function

End Class
