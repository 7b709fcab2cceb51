Imports System.IO

''' <summary>
''' Institution names for report headers. The names come from the product's key file (written
''' by ExpiryChecking.CreateExpiryFile) in the folder given; without that file the product
''' defaults of CommonDetails (Branch) stand. The key file holds no state, so State is always
''' the default.
''' </summary>
Public Class NewHeader
    Public Enum Products
        Banking = 1
        CBS
        iCBS
        Core
        PBcbs
        WT
        Common
    End Enum

    Public ClientName1 As String
    Public ClientName2 As String
    Public City As String
    Public State As String

    Public Sub New(ByVal pProduct As Products, ByVal pPath As String)
        Dim objDefaults As New Branch
        ClientName1 = objDefaults.InstitutionName1
        ClientName2 = objDefaults.InstitutionName2
        City = objDefaults.City
        State = objDefaults.State

        ' Every product listed is a banking product and shares the CBS key file.
        Dim sKeyFile As String = Path.Combine(pPath, "CBSKeys.Key")
        If Not File.Exists(sKeyFile) Then Exit Sub
        Dim sTmp As String = Path.GetTempFileName()
        Try
            Call New clsFunctions().DecryptFile(sKeyFile, sTmp)
            Dim ds As New DataSet
            ds.ReadXml(sTmp)
            If ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then Exit Sub
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            If dr.Table.Columns.Contains("BankName") Then ClientName1 = dr("BankName").ToString
            If dr.Table.Columns.Contains("BranchName") Then ClientName2 = dr("BranchName").ToString
            If dr.Table.Columns.Contains("CityName") Then City = dr("CityName").ToString
        Finally
            File.Delete(sTmp)
        End Try
    End Sub
End Class
