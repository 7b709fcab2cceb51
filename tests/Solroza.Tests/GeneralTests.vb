' Checks two routines of the General library. Passwords encrypted by clsFunctions are tied to the
' user name given, and ExpiryChecking.GetExpDateCode refuses a missing expiry file and one issued
' for another software ID, reporting each through its error string.
Imports System.IO
Imports Solroza.General

Public Class GeneralTests

    <Fact>
    Public Sub PasswordIsDecryptedOnlyForItsOwnUser()
        Dim oFunc As New clsFunctions
        Dim sCipher As String = oFunc.EncryptPassword("Pass@123", "TELLER1", clsFunctions.eSoftware.swCBS)
        Assert.NotEqual("", sCipher)
        Assert.NotEqual("Pass@123", sCipher)
        Assert.Equal("Pass@123", oFunc.DecryptPassword(sCipher, "TELLER1", clsFunctions.eSoftware.swCBS))
        ' The same cipher decrypted under another user name must not give the password back.
        Assert.NotEqual("Pass@123", oFunc.DecryptPassword(sCipher, "TELLER2", clsFunctions.eSoftware.swCBS))
    End Sub

    <Fact>
    Public Sub ExpiryCheckRejectsMissingFileAndOtherSoftwaresFile()
        Dim oExp As New ExpiryChecking
        Dim dExp, dSys, dWork As Date
        Dim sCode As String = "", sErr As String = ""
        ' A fresh GUID name in the temp folder ensures the first check meets a file that does not
        ' exist.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")

        Assert.False(oExp.GetExpDateCode(sFile, Date.Today, clsFunctions.eSoftware.swCBS, dExp, sCode, dSys, dWork, sErr))
        Assert.Equal("Software expiry file not found", sErr)

        ' An expiry file made out for another product is refused by the CBS check.
        Dim dt As New DataTable("dtXML")
        dt.Columns.Add("EndDate", GetType(Date))
        dt.Columns.Add("ExpiryCode", GetType(String))
        dt.Columns.Add("SoftwareID", GetType(Integer))
        ' SoftwareID is swForex while the check below asks for swCBS.
        dt.Rows.Add(Date.Today.AddYears(1), "X", CInt(clsFunctions.eSoftware.swForex))
        dt.WriteXml(sFile)
        ' The XML is passed through EncryptFile before GetExpDateCode reads it.
        Call New clsFunctions().EncryptFile(sFile)
        ' sErr is cleared so the asserted message comes from the second call alone.
        sErr = ""
        Assert.False(oExp.GetExpDateCode(sFile, Date.Today, clsFunctions.eSoftware.swCBS, dExp, sCode, dSys, dWork, sErr))
        Assert.Equal("Not a valid expiry file for current software", sErr)
    End Sub

End Class
