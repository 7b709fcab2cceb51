' Reads and changes TrnSuspiciousDetails rows, keyed by transaction date, branch code and auto
' number. The keyed methods build SQL text with the date formatted by GetDateStringForSQL and pass
' it to OpenDataTable or ExecuteQuery, while InsertRecord saves a caller-filled DataTable through
' UpdateDataTable. The branch queries total the marked amounts per account, list one account's
' marked rows, or list rows still awaiting authorisation on a date. Every failure is rethrown
' wrapped by LANVOVEXError with gModuleName.
Imports Solroza.Banking.CBS.Enums

Public Class dTrnSuspiciousDetails
    Inherits DataCommon

    Private Const gModuleName As String = "iCBSData.dTrnSuspiciousDetails"

    Public Function GetRecord(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pAuto As Long) As DataTable
        Try
            Dim sSQL As String
            sSQL = "select " & dbHelper.GetFieldNames("TrnSuspiciousDetails") & " from TrnSuspiciousDetails" & _
                   " where trndate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                   " and branchcode=" & pBranchCode & _
                   " and auto=" & pAuto
            Return OpenDataTable(sSQL, "TrnSuspiciousDetails", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function UpdateSuspiciousCode(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pAuto As Long, ByVal pNewSuspiciousCode As Short) As Boolean
        Try
            Dim sSQL As String = ""
            ' A new code of zero deletes the keyed row instead of storing zero; any other value
            ' overwrites suspiciouscode.
            If pNewSuspiciousCode = 0 Then
                sSQL = "delete from trnsuspiciousdetails where trndate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                    " and branchcode=" & pBranchCode & " and auto=" & pAuto
            Else
                sSQL = "update trnsuspiciousdetails set suspiciouscode=" & pNewSuspiciousCode & " where trndate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                " and branchcode=" & pBranchCode & " and auto=" & pAuto
            End If
            ExecuteQuery(sSQL, True, 180)
            ' Returns True once the statement runs, even if no row matched; failures arrive only
            ' as the thrown error.
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateSuspiciousCode", gModuleName, True)
        End Try

    End Function

    Public Function GetSuspAcNos(ByVal BranchCode As Integer) As DataTable
        Dim dst As DataTable = Nothing
        Try
            Dim sQry As String = String.Empty

            sQry = "SELECT b.AcNo,c.Name,d.ClearBalance as Balance,SUM(b.CrAmount) AS CrAmount,SUM(b.DrAmount) AS DrAmount From"
            ' The inner query splits Amount by crdrInd: 1 fills CrAmount, 2 fills DrAmount, and
            ' other values leave both null. SUM skips nulls, so rows (1, 100), (2, 40), (1, 25)
            ' give CrAmount 125 and DrAmount 40.
            sQry += " (SELECT a.*,CASE WHEN a.crdrInd=1 THEN a.Amount End AS CrAmount,Case WHEN a.crdrInd=2 THEN a.Amount End AS DrAmount"
            sQry += " FROM TrnSuspiciousDetails a WHERE a.BranchCode=" & BranchCode & ") b,Accounts c,AccountMaster d"
            ' Inner joins drop any account missing from Accounts or AccountMaster; results are
            ' grouped by account, name and clear balance and ordered by account number.
            sQry += " WHERE b.AcNo=c.AcNo AND b.AcNo=d.AcNo Group By b.acno,c.Name,d.ClearBalance ORDER BY b.acno"

            dst = OpenDataTable(sQry, "TrnSusp", True)
            Return dst 
        Catch ex As Exception 
            Throw basGen.LANVOVEXError(ex, "GetSuspAcNos", gModuleName, True)
        End Try
    End Function

    Public Function GetSuspDetails(ByVal BranchCode As Integer, ByVal AcNo As Long) As DataTable
        Dim dst As DataTable = Nothing
        Dim sQry As String
        Try
            sQry = String.Empty
            sQry = "SELECT a.TrnDate,a.Auto,a.Amount,CASE WHEN a.CrDrInd=1 THEN 'Credit' WHEN a.CrDrInd=2 THEN 'Debit' END AS CrDr,b.AlphaCode AS Opr,a.MarkTime,c.Descr As SuspiciousCode"
            ' Left joins keep each row even without a matching Users entry or English description,
            ' leaving those columns null; LangID is upper-cased so any casing of en-US matches.
            sQry += " FROM TrnSuspiciousDetails a LEFT JOIN Users b ON a.MarkOpr = b.Code LEFT JOIN (SELECT Code,Descr FROM SuspiciousTypes WHERE UPPER(LangID)='EN-US') c ON a.SuspiciousCode=c.Code"
            sQry += " WHERE a.BranchCode=" & BranchCode & " AND a.AcNo=" & AcNo
            dst = OpenDataTable(sQry, "TrnSusp", True)
            Return dst
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetSuspAcNos", gModuleName, True)
        End Try
    End Function
    Public Function GetUnauthorisedSuspTrn(ByVal BranchCode As Integer, ByVal mTrnDate As Date) As DataTable
        Dim dst As DataTable = Nothing
        Dim sQry As String
        Try
            sQry = String.Empty
            ' Keeps rows for the date with isfromtrn=1, Authorised null or 0, and status null or
            ' anything but 9, since the function from GetIsNullForSQL turns null into 0. Inner
            ' joins drop rows whose account or marking operator is not found.
            sQry = "select t.acno,t.auto,t.trndate,t.branchcode,t.amount,a.name,u.alphacode " & _
                    "from TrnSuspiciousDetails t,accounts a ,users u  where u.code=t.markopr " & _
                    "and t.acno =a.acno and t.branchcode=" & BranchCode & " and " & GetIsNullForSQL() & "(t.Authorised,0) = 0  " & _
                    "and " & GetIsNullForSQL() & "(t.status,0)<>9  and t.isfromtrn=1 and t.trndate = '" & GetDateStringForSQL(mTrnDate, False) & "' " & _
                    " order by t.auto"
            dst = OpenDataTable(sQry, "TrnSusp", True)
            Return dst
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetUnauthorisedSuspTrn", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every column of the keyed row without filtering on Authorised or status; the caller
    ''' reads those fields itself.
    ''' </summary>
    Public Function IsUnAuthoSuspiciousTrn(ByVal pTrnDate As Date, ByVal pBranchCode As Integer, ByVal pAuto As Long) As DataTable
        Dim objDataTable As DataTable = Nothing
        Try

            Try
                Dim strSQL As String = "select * from TrnSuspiciousDetails where trndate='" & GetDateStringForSQL(pTrnDate, False) & "'" & _
                                       " and branchcode=" & pBranchCode & " and auto=" & pAuto
                objDataTable = OpenDataTable(strSQL, "", True)
            Catch ex As Exception
                Throw LANVOVEXError(ex, "IsUnAuthoSuspiciousTrn", gModuleName, True)
            End Try

        Finally
        End Try
        Return objDataTable

    End Function
End Class
