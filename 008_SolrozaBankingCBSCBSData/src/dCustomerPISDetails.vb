''' <summary>
''' Reads and saves PIS detail rows keyed by customer number and issues NriOcbCode values for new
''' rows. For each new row, InsertUpdateRecord takes the letter already in its NriOcbCode. It asks
''' GetNextNriOcbCode for the number after the highest saved code starting with that letter. It then
''' steps past any code already given to an earlier row in the same call, since none are saved until
''' UpdateDataTable runs at the end.
''' </summary>
Public Class dCustomerPISDetails
    Inherits DataCommon
    Private Const TableName As String = "CustomerPISDetails"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCustomerPISDetails"

    Public Function GetRecord(ByVal pCustomerNo As Integer) As DataTable
        Try
            Dim pSQLString As String = dbHelper.GetSelectQuery(TableName) & " where CustNo = " & pCustomerNo
            GetRecord = OpenDataTable(pSQLString, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetRecord", gModuleName, True)

        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim flgUpdate As Boolean
            ' The save runs once for the whole table and returns its result. An empty table
            ' returns False because flgUpdate is never set.
            Dim pAssigned As New System.Collections.Generic.List(Of String)
            For Each dr As DataRow In dt.Rows 'Assigned NriOcbCode for New Row Only
                If dr.RowState = DataRowState.Added Then
                    ' pPrefix is the first character of the trimmed code, or empty when the code
                    ' is blank, and is used to rebuild bumped codes.
                    Dim pPrefix As String = Left(dr("NriOcbCode").ToString.Trim, 1)
                    Dim pCode As String = GetNextNriOcbCode(dr("NriOcbCode"))
                    ' Example: if the highest saved code is R0000041, two new rows starting with R
                    ' both get R0000042 from the query, so the second is bumped to R0000043.
                    Do While pAssigned.Contains(pCode)
                        pCode = pPrefix & (Val(Mid(pCode, pPrefix.Length + 1)) + 1).ToString("0000000")
                    Loop
                    pAssigned.Add(pCode)
                    dr("NriOcbCode") = pCode
                End If
            Next
            If dt.Rows.Count > 0 Then
                flgUpdate = UpdateDataTable(dt, True)
            End If
            Return flgUpdate
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "InsertUpdateRecord", gModuleName, True)

        End Try
    End Function

    Public Function GetList() As DataTable
        Try
            Dim pSQLString As String = dbHelper.GetSelectQuery(TableName) & " Order By CustNo"
            GetList = OpenDataTable(pSQLString, TableName, True)
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetList", gModuleName, True)

        End Try
    End Function

    Public Function GetNextNriOcbCode(ByVal pCustomerName As String) As String
        'created to generate next NriOCBCode on every insert
        Dim pDataTable As DataTable
        Dim pDigit As Integer
        Dim pSQLString As String
        Dim pNextValue As String
        Try
            If DBType = Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
                ' Descending text order finds the highest code; for codes of one letter plus seven
                ' digits this matches numeric order. The letter is compared in upper case with
                ' quotes doubled.
                pSQLString = " Select NriOcbCode from ( Select NriOcbCode from CustomerPISDetails " & " where UPPER(NriOcbCode) like '" & Left(pCustomerName.Trim.ToUpper, 1).Replace("'", "''") & "%' Order By NriOcbCode Desc ) where Rownum < 2 "
            Else
                pSQLString = " Select top 1 NriOcbCode from CustomerPISDetails " & " where UPPER(NriOcbCode) like '" & Left(pCustomerName.Trim.ToUpper, 1).Replace("'", "''") & "%' Order By NriOcbCode Desc "
            End If
            pDataTable = OpenDataTable(pSQLString, "", True)
            If pDataTable.Rows.Count > 0 Then
                ' Digits are read from the second character on. Val gives 0 for text that does not
                ' start with a number, and an empty result also starts from 0, giving the letter
                ' plus 0000001.
                pDigit = Val(Mid(pDataTable.Rows(0)("NriOcbCode").ToString.Trim, 2))
            Else
                pDigit = 0
            End If
            pNextValue = Left(pCustomerName.Trim, 1) & (pDigit + 1).ToString("0000000")
            Return pNextValue
        Catch oExcp As Exception
            Throw LANVOVEXError(oExcp, "GetNextNriOcbCode", gModuleName, True)

        End Try
    End Function
End Class
