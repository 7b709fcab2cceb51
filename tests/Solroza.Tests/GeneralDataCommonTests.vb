' Exercises DataCommon against the database whose folder comes from the DBCONNFILEPATH app
' setting, each scenario run through Client.Run. The running-number scenario copies the client's
' connection file to KeyCheckDBConn.txt, then checks that branch running numbers and batch numbers
' draw on one counter, that a row edited through OpenDataTable and UpdateDataTable moves that
' counter, and that a view can be dropped, created, queried and dropped again. The missing-file
' scenario gives DataCommon a connection file name that does not exist and expects the error to
' name its full path.
Imports System.Configuration
Imports System.IO
Imports Solroza.General

' J38 Solroza.General.DataCommon as a caller of the General library uses it, on the SQL Server stand-in:
' its connection file KeyCheckDBConn.txt sits beside the client's cbsdbconn.txt, saved the same way.
Public Class GeneralDataCommonTests

    <Fact>
    Public Sub BranchRunningNumbersFollowOn()
        Client.Run(AddressOf RunningNoScenario)
    End Sub

    Private Shared Sub RunningNoScenario()
        Dim sDir As String = ConfigurationManager.AppSettings("DBCONNFILEPATH")
        ' Overwrite is on, so a file left by an earlier run is replaced rather than failing the
        ' copy.
        File.Copy(sDir & "\cbsdbconn.txt", sDir & "\KeyCheckDBConn.txt", True)
        Dim dc As New DataCommon

        Dim n As Double = dc.GetNextBranchRunningNo(1001, "J38")
        ' Two calls in a row give consecutive numbers, and GetNextBatchNumber on the same table
        ' and code takes the next one. For example, if n is 41, the calls give 42 and then 43.
        Assert.Equal(n + 1, dc.GetNextBranchRunningNo(1001, "J38"))
        Assert.Equal(CInt(n) + 2, dc.GetNextBatchNumber("BranchRunningNumbers", 1001, "J38"))

        Dim dt As DataTable = Nothing
        dc.OpenDataTable("SELECT * FROM BranchRunningNumbers WHERE BranchCode = 1001 AND RunningNoCode = 'J38'", dt, "BranchRunningNumbers")
        ' Setting LastRunningNo to n + 100 means the next call returns n + 101. With n at 41, the
        ' row holds 141 and the next number is 142.
        dt.Rows(0)("LastRunningNo") = CInt(n) + 100
        Assert.True(dc.UpdateDataTable(dt))
        Assert.Equal(n + 101, dc.GetNextBranchRunningNo(1001, "J38"))

        Assert.Equal(#12/14/2026#, dc.GetWorkingDate(1001))
        Assert.True(dc.CheckTableExists("BranchRunningNumbers"))
        Assert.False(dc.CheckTableExists("NoSuchTable"))
        ' The view is dropped first, so the CreateView below starts with no view of that name.
        Assert.True(dc.DropView("vJ38RunningNos"))
        Assert.True(dc.CreateView("vJ38RunningNos", "SELECT BranchCode, LastRunningNo FROM BranchRunningNumbers"))
        Assert.Equal(1, dc.OpenDataSet("SELECT * FROM vJ38RunningNos WHERE BranchCode = 1001").Tables(0).Select("LastRunningNo = " & (n + 101)).Length)
        Assert.True(dc.DropView("vJ38RunningNos"))
        ' Once the view is dropped, a query on it must raise an exception.
        Assert.ThrowsAny(Of Exception)(Function() dc.ExecuteScalar("SELECT COUNT(*) FROM vJ38RunningNos"))
    End Sub

    <Fact>
    Public Sub AMissingConnectionFileIsNamed()
        Client.Run(AddressOf MissingFileScenario)
    End Sub

    Private Shared Sub MissingFileScenario()
        Dim dc As New DataCommon With {.pDBConnFileName = "NoSuchDBConn.txt"}
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() dc.ExecuteScalar("SELECT 1"))
        ' The message is the configured folder, a backslash, the file name and " not found".
        Assert.Equal(ConfigurationManager.AppSettings("DBCONNFILEPATH") & "\NoSuchDBConn.txt not found", ex.Message)
    End Sub

End Class
