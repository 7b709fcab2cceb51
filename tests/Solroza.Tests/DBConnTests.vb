' Checks that the database connection form saves a connection file and reads it back, by driving
' the form's private controls through reflection. Each test makes a fresh temporary folder and
' sets it as the current directory. It shows the form and answers its dialogs automatically. It
' then fills the fields, presses save, and switches the product combo away and back so the form
' reloads the file into its fields. The current directory is restored in Finally so later tests
' start where they expect.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Public Class DBConnTests

    Private Shared Function Field(Of T)(ByVal frm As Form, ByVal sName As String) As T
        ' Looks up a non-public instance field whose name is sName with a leading underscore, so
        ' "txtServerName" reads "_txtServerName"; a name with no such field makes GetField return
        ' Nothing and the call throw.
        Return CType(frm.GetType().GetField("_" & sName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frm), T)
    End Function

    ' Answers every message box the form opens with Yes (OK for a plain message).
    Private Shared Sub AnswerDialogs(ByVal frm As Form)
        ' A Windows Forms timer ticks on the UI thread, so it still fires while a modal dialog
        ' runs its own message loop; setting DialogResult on that dialog closes it.
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 ' The open forms are copied to a list first, because closing a
                                 ' dialog changes Application.OpenForms during the loop.
                                 For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                     If f IsNot frm Then f.DialogResult = DialogResult.Yes
                                 Next
                             End Sub
        tmr.Start()
    End Sub

    <Fact>
    Public Sub SavedFileIsReadBackAsTheConnectionStringTyped()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim sWasDir As String = Directory.GetCurrentDirectory()
        ' Save writes its file relative to the current directory, so each run gets its own file in
        ' sDir.
        Directory.SetCurrentDirectory(sDir)
        Try
            Using frm As New DBConn.frmDBConn
                frm.Show()
                ' Started before any save click, so the dialogs the save shows cannot block the
                ' test.
                AnswerDialogs(frm)
                Field(Of TextBox)(frm, "txtServerName").Text = "localhost"
                Field(Of TextBox)(frm, "txtDBName").Text = "CBS"
                Field(Of TextBox)(frm, "txtUserID").Text = "cbsuser"
                Field(Of TextBox)(frm, "txtPassword").Text = "secret"
                Field(Of Button)(frm, "btnSave").PerformClick()

                Dim sRead As String = New Solroza.General.clsFunctions().GetStringFromEncryptedFile(Path.Combine(sDir, "cbsdbconn.txt"))
                Assert.Equal("Server=localhost;database=CBS;User ID=cbsuser;Password= secret;Pooling=True;Max Pool Size=200;Application Name=iCBSNET", sRead)

                ' Choosing the product again reads the file back into the fields.
                Dim cmb As ComboBox = Field(Of ComboBox)(frm, "cmbProd")
                ' Index 1 leaves the fields empty; returning to index 0 is what reloads them from
                ' the saved file.
                cmb.SelectedIndex = 1
                Assert.Equal("", Field(Of TextBox)(frm, "txtServerName").Text)
                cmb.SelectedIndex = 0
                Assert.Equal("localhost", Field(Of TextBox)(frm, "txtServerName").Text)
                Assert.Equal("CBS", Field(Of TextBox)(frm, "txtDBName").Text)
                Assert.Equal("cbsuser", Field(Of TextBox)(frm, "txtUserID").Text)
            End Using
        Finally
            Directory.SetCurrentDirectory(sWasDir)
        End Try
    End Sub

    ' A file saved with the Oracle option is read back as Oracle, its server in the server box, so a re-save
    ' keeps the Oracle form (the connection fails here: the save is answered Yes).
    <Fact>
    Public Sub AnOracleFileIsReadBackAsOracle()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim sWasDir As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(sDir)
        Try
            Using frm As New DBConn.frmDBConn
                frm.Show()
                AnswerDialogs(frm)
                ' With the Oracle box ticked, the server box holds the Oracle name and no database
                ' name is entered.
                Field(Of CheckBox)(frm, "chkOracle").Checked = True
                Field(Of TextBox)(frm, "txtServerName").Text = "ORCL"
                Field(Of TextBox)(frm, "txtUserID").Text = "cbsuser"
                Field(Of Button)(frm, "btnSave").PerformClick()

                Dim cmb As ComboBox = Field(Of ComboBox)(frm, "cmbProd")
                cmb.SelectedIndex = 1
                Assert.False(Field(Of CheckBox)(frm, "chkOracle").Checked)
                cmb.SelectedIndex = 0
                Assert.True(Field(Of CheckBox)(frm, "chkOracle").Checked)
                Assert.Equal("ORCL", Field(Of TextBox)(frm, "txtServerName").Text)
                Assert.Equal("cbsuser", Field(Of TextBox)(frm, "txtUserID").Text)
            End Using
        Finally
            Directory.SetCurrentDirectory(sWasDir)
        End Try
    End Sub

End Class
