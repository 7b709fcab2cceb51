' Reads and writes customer default parameters for one customer base type through the data layer,
' keeping the fetched table in the shared rsMain. GetRecord fills it and then calls
' FillProperties; InsertUpdateRecord calls FillRs on it before saving it, so updates rely on an
' earlier GetRecord.
Partial Public Class bCustomerDefaultPara
    Inherits BusinessCommon

    Public Function GetRecord(ByVal pCustBaseType As Short) As Boolean
        Try
            Dim objDCDP As New CBSData.dCustomerDefaultPara
            rsMain = objDCDP.GetRecord(pCustBaseType)
            ' Stays False when the fetch returns nothing or an empty table, and FillProperties is
            ' then skipped.
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            objDCDP = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objDCDP As New CBSData.dCustomerDefaultPara
            Dim rsTemp As DataRow

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Loads the table for base type 0 only for its column layout; the returned table
                ' replaces rsMain, and its rows are cleared.
                rsMain = objDCDP.GetRecord(0)
                rsMain.Clear()

                ' On insert, this single blank row is the one FillRs and the save then work on.
                rsTemp = rsMain.NewRow()
                rsMain.Rows.Add(rsTemp)
            End If

            FillRs()
            InsertUpdateRecord = objDCDP.InsertUpdateRecord(rsMain)
            objDCDP = Nothing
        Catch ex As Exception
            ' Errors are rethrown wrapped with the method and module names.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
