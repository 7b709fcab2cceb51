' Reads and writes rows of the AccountCardPrintDtl table through the DataCommon helpers: it
' numbers new rows, fetches one by Auto, counts the rows of an account, and lists or closes out
' cards whose CardStatus is null or 'A'. DeActivatePreviousCards excludes the row whose Auto
' equals pNewAuto, so that row must already hold its number, as InsertUpdateRecord assigns it.
' Every method catches any exception and rethrows what LANVOVEXError returns for it.
Imports Solroza.Banking.CBS.BaseClasses
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class dAccountCardPrintDtl : Inherits DataCommon
    Private Const TableName As String = "AccountCardPrintDtl"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAccountCardPrintDtl"

    ''' <summary>
    ''' Only rows in the Added state get a number. The first one calls GetNextAutoNo once and the
    ''' rest count up from it, so if GetNextAutoNo returns 41, three added rows get 41, 42 and 43.
    ''' Modified rows keep their Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        Try
            Dim intNextAutoNo As Integer
            For Each drow As DataRow In dt.Rows
                If drow.RowState = DataRowState.Added Then
                    ' A value of 0 means no number has been fetched yet in this call.
                    If intNextAutoNo = 0 Then
                        intNextAutoNo = GetNextAutoNo(TableName)
                    Else
                        intNextAutoNo = intNextAutoNo + 1
                    End If
                    drow("Auto") = intNextAutoNo
                End If
            Next

            Return UpdateDataTable(dt, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try

    End Function
    Public Function GetRecord(ByVal pAutoNo As Integer) As DataTable

        Try

            Dim sSql As String
            sSql = GetSelectQuery(TableName) & " where Auto=" & pAutoNo
            Return OpenDataTable(sSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Marks the account's active rows (CardStatus null or 'A') with 'R' and the remark 'Reprint',
    ''' and stores pNewAuto in their NewAuto. Rows with no customer (null or 0) are included along
    ''' with those of pCustNo. It returns True whenever the statement does not throw, even if no row
    ''' matched.
    ''' </summary>
    Public Function DeActivatePreviousCards(ByVal pAcNo As Long, ByVal pCustNo As Integer, ByVal pNewAuto As Integer) As Boolean

        Dim strSQL As String

        Try

            strSQL = "Update AccountCardPrintDtl Set CardStatus='R',Remarks='Reprint',NewAuto=" & pNewAuto & " where AcNo=" & pAcNo & " and (CardStatus is Null Or CardStatus='A') " & _
                          " and (CustNo is null or CustNo=0 or CustNo=" & pCustNo & ")" & _
                          " and Auto<>" & pNewAuto

            ExecuteQuery(strSQL, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeActivatePreviousCards", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Counts every row of the account whatever its CardStatus, so replaced and expired cards are
    ''' counted too.
    ''' </summary>
    Public Function GetNoOfTimesCardPrinted(ByVal pAcNo As Long) As Integer
        Dim intExecuteScalar As Object
        Dim strSQL As String
        Try

            strSQL = "select count(Auto) from AccountCardPrintDtl where AcNo = " & pAcNo
            intExecuteScalar = ExecuteScalar(strSQL, True)

            ' Treats a DBNull result as 0 so that CInt does not fail.
            If IsDBNull(intExecuteScalar) Then intExecuteScalar = 0
            Return CInt(intExecuteScalar)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNoOfTimesCardPrinted", gModuleName, True)
        Finally
            intExecuteScalar = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Outer joins keep a card in the list even when its CustNo or Operator has no match; CustName
    ''' and UserAlpha are then null.
    ''' </summary>
    Public Function GetListForDeactivate(ByVal pAcNo As Long) As DataTable

        Try

            Dim strSQL As String
            strSQL = "select " & GetFieldNames(TableName, "a") & ",c.Name as CustName,u.alphacode as UserAlpha " & _
                     " from AccountCardPrintDtl a Left Outer Join Customer C on a.CustNo=c.code " & _
                     " Left Outer Join Users U on a.Operator=u.code " & _
                     " where (CardStatus is Null Or CardStatus='A') and AcNo=" & pAcNo

            Return OpenDataTable(strSQL, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForDeactivate", gModuleName, True)
        End Try

    End Function
    ''' <summary>
    ''' Expires every active card whose ExpiryDate is on or before pWorkingDate. For example, with a
    ''' working date of the 31st, a card expiring on the 31st is expired in that run. CorrTime takes
    ''' the server clock, through sysdate on Oracle and getdate() on other databases.
    ''' </summary>
    Public Function MarkCardExpireAtDayEnd(ByVal pWorkingDate As Date, ByVal pOperator As Integer) As Boolean

        Dim strSQL As String
        Try

            strSQL = "Update AccountCardPrintDtl Set CardStatus='E', Remarks='Auto-Expired', " & _
                      " CorrOpr=" & pOperator & ",CorrTime=" & IIf(DBType = DataBaseTypeEnum.Oracle, "sysdate", "getdate()") & _
                      " Where (CardStatus is Null Or CardStatus='A') and ExpiryDate <= '" & GetDateStringForSQL(pWorkingDate, False) & "'"

            ExecuteQuery(strSQL, True, 180)

            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkGuaranteeRetireAtDayEnd", gModuleName, True)
        End Try
    End Function

End Class
