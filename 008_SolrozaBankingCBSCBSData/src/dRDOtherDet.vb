#Region "Manager Information"
'****************************************************************************
'Class Name		        :	dRDOtherDet 
'Created Date           :   Monday, January 10, 2006
'****************************************************************************
#End Region

''' <summary>
''' Reads and saves RDOtherDet rows keyed by branch, transaction number and transaction date through
''' the inherited DataCommon helpers, and can rewrite the amount of the matching dailytransactions
''' row. GetRecord and updateAmountForTrn both write the date with SQLDATEFORMAT(False). Errors are
''' wrapped by LANVOVEXError and rethrown.
''' </summary>
Public Class dRDOtherDet
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRDOtherDet"

    Protected Const TableName As String = "RDOtherDet"

#Region "GetRecord"

    Public Function GetRecord( _
    ByVal pBranchCode As Integer, _
    ByVal pTrnAuto As Integer, _
    ByVal pTrnDate As Date, _
    Optional ByVal sQuery As String = "") As DataTable

        Dim mOpenQuery As String

        Try

            ' A non-blank sQuery is run as given, and the key parameters are then ignored.
            If sQuery.Trim = "" Then

                mOpenQuery = dbHelper.GetSelectQuery(TableName) & _
                " where BranchCode = " & pBranchCode & " and  TrnAuto = " & pTrnAuto & _
                " and TrnDate = '" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'"

            Else

                mOpenQuery = sQuery

            End If
            Return OpenDataTable(mOpenQuery, TableName, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)

        End Try

    End Function

#End Region

#Region " Function InsertUpdateRecord "

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try

            Return UpdateDataTable(dt, True)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)

        End Try

    End Function

#End Region

#Region "updateAmountForTrn"
    Public Function updateAmountForTrn(ByVal pBranchCode As Integer, _
                                       ByVal pTrnAuto As Integer, _
                                       ByVal pTrnDate As Date, _
                                       ByVal mTrnAmt As Decimal _
                                       ) As Boolean

        Try

            ' The dailytransactions row is matched on the same three values used for RDOtherDet,
            ' with pTrnAuto compared to its auto column, and only its amount is changed.
            ExecuteQuery("update dailytransactions set amount = " & mTrnAmt & _
                         " where branchcode = " & pBranchCode & _
                         " and auto=" & pTrnAuto & " and trndate ='" & pTrnDate.ToString(SQLDATEFORMAT(False)) & "'", True, 180)


        Catch ex As Exception
            Throw LANVOVEXError(ex, "updateAmountForTrn", gModuleName, True)
        End Try
    End Function

#End Region

End Class
