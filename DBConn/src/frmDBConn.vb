''' <summary>
''' Edits, tests and stores database connection strings, one encrypted file per product chosen in
''' cmbProd. Choosing a product runs cmbProd_SelectedIndexChanged, which clears the inputs, decrypts
''' that product's file through a temp file and splits its text on semicolons back into the boxes.
''' GetConnString rebuilds a string from the boxes for either Oracle or SQL Server, and both the
''' test and save buttons open a connection with it. GetProductFileName maps the combo index to a
''' file name, so the combo's item order must match its Select Case. The file holds UTF-16 text and
''' sits in the process's current directory.
''' </summary>
Public Class frmDBConn

    Private Sub btnTestConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConn.Click

        Dim oConn As Data.Common.DbConnection = Nothing
        Dim sConnString As String

        Try

            ' With no product selected there is nothing to test; the Finally still runs, with
            ' oConn still Nothing.
            If cmbProd.SelectedIndex = -1 Then
                Exit Sub
            End If

            sConnString = GetConnString()

            ' The provider follows the Oracle box, matching GetConnString, which emits "Data
            ' Source=" keys for Oracle and "Server=" keys for SQL Server.
            If chkOracle.Checked Then
                oConn = New Data.OracleClient.OracleConnection
            Else
                oConn = New Data.SqlClient.SqlConnection
            End If
            oConn.ConnectionString = sConnString

            oConn.Open()
            MessageBox.Show("Connection Successfull")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error in Connection")
        Finally
            ' oConn is still Nothing if GetConnString or the constructor threw, so it is checked
            ' before State is read.
            If Not oConn Is Nothing Then
                If oConn.State = ConnectionState.Open Then
                    oConn.Close()
                End If
            End If
            oConn = Nothing
        End Try

    End Sub

    Private Sub chkIntegrated_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIntegrated.CheckedChanged
        ' Integrated security sends no user or password (see GetConnString), so those boxes are
        ' disabled while it is checked.
        If chkIntegrated.Checked Then
            txtUserID.Enabled = False
            txtPassword.Enabled = False
        Else
            txtUserID.Enabled = True
            txtPassword.Enabled = True
        End If

    End Sub

    Private Sub cmbProd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbProd.Validating
        ' Focus is pulled back, but e.Cancel is never set, so leaving the control is not blocked.
        If cmbProd.SelectedIndex = -1 Then
            cmbProd.Focus()
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting index 0 raises SelectedIndexChanged, so the first product's file is loaded at
        ' startup.
        cmbProd.SelectedIndex = 0
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

        Dim oConn As Data.Common.DbConnection = Nothing
        Dim sConnString As String
        Dim bCreateFile As Boolean
        Dim oFuncs As Solroza.General.clsFunctions = Nothing

        Try

            If cmbProd.SelectedIndex = -1 Then
                Exit Sub
            End If

            sConnString = GetConnString()

            If chkOracle.Checked Then
                oConn = New Data.OracleClient.OracleConnection
            Else
                oConn = New Data.SqlClient.SqlConnection
            End If
            oConn.ConnectionString = sConnString

            Try
                ' Writing is the default; only a failed Open followed by a No answer suppresses
                ' the file.
                bCreateFile = True
                oConn.Open()
            Catch ex1 As Exception
                Dim dlgRes As DialogResult
                dlgRes = MessageBox.Show("Connection Failed, Still want to create the file", "SQL Connection", MessageBoxButtons.YesNo)
                If dlgRes = DialogResult.No Then
                    bCreateFile = False
                Else
                    bCreateFile = True
                End If
            Finally
                oConn.Close()
            End Try

            If bCreateFile Then
                Dim sW As String
                Dim sFile As String
                Dim bytString() As Byte

                ' Unicode here is UTF-16 little-endian; the load handler decodes with the same
                ' encoding, so the two must change together.
                bytString = System.Text.Encoding.Unicode.GetBytes(sConnString)
                sFile = GetProductFileName(CShort(cmbProd.SelectedIndex))
                sW = sFile
                ' The path uses the process's current directory, not the executable's folder, so
                ' saves and loads meet only while that directory is unchanged.
                sFile = My.Computer.FileSystem.CurrentDirectory + "\" + sFile

                My.Computer.FileSystem.WriteAllBytes(sFile, bytString, False)

                oFuncs = New Solroza.General.clsFunctions
                ' The plain text file written just above is handed to EncryptFile by path; loading
                ' reads it back only through DecryptFile.
                oFuncs.EncryptFile(sFile)
                MessageBox.Show(sW + " file created successfuly", "DBConn", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error in Connection")
        Finally
            If Not IsNothing(oConn) Then
                If oConn.State = ConnectionState.Open Then
                    oConn.Close()
                End If
            End If
            oConn = Nothing
            oFuncs = Nothing
        End Try


    End Sub


    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
        End
    End Sub

    Private Sub cmbProd_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProd.SelectedIndexChanged

        Dim oFuncs As Solroza.General.clsFunctions = Nothing
        Dim sFileName As String
        Dim sContent As String
        Dim sParams() As String
        Dim iIndex As Int16

        Try
            If cmbProd.SelectedIndex = -1 Then
                Exit Sub
            End If

            ' The file name is derived before the boxes are cleared, which matters for index 27,
            ' whose name includes txtDBName.
            sFileName = GetProductFileName(CShort(cmbProd.SelectedIndex))
            ' Resetting every input first means keys absent from the file leave blank fields
            ' rather than the previous product's values; unchecking chkOracle also re-enables its
            ' dependent controls.
            txtServerName.Text = ""
            txtDBName.Text = ""
            txtUserID.Text = ""
            txtPassword.Text = ""
            chkIntegrated.Checked = False
            chkFailOver.Checked = False
            txtFailOverServerName.Text = ""
            chkOracle.Checked = False

            sFileName = My.Computer.FileSystem.CurrentDirectory + "\" + sFileName

            If My.Computer.FileSystem.FileExists(sFileName) Then
                Dim sTmp As String

                ' The decrypted text goes to a temp file that the Finally deletes even when
                ' DecryptFile or the read throws.
                sTmp = My.Computer.FileSystem.GetTempFileName

                Try
                    oFuncs = New Solroza.General.clsFunctions
                    oFuncs.DecryptFile(sFileName, sTmp)
                    oFuncs = Nothing

                    sContent = System.Text.Encoding.Unicode.GetString(My.Computer.FileSystem.ReadAllBytes(sTmp))
                Finally
                    If My.Computer.FileSystem.FileExists(sTmp) Then
                        My.Computer.FileSystem.DeleteFile(sTmp)
                    End If
                End Try
                If sContent.Trim <> "" Then
                    ' Each semicolon-separated pair is matched by a case-sensitive prefix, and the
                    ' length test before each Substring keeps short parts from throwing. For
                    ' example, "Server=srv1" has length 11 > 6, so the prefix "Server=" matches
                    ' and Substring(7) gives "srv1". No branch reads "Password=", so the password
                    ' box stays empty after a load.
                    sParams = sContent.Split(";"c)
                    For iIndex = 0 To CShort(sParams.GetUpperBound(0))
                        If sParams(iIndex).Length > 11 Then
                            If sParams(iIndex).Substring(0, 12) = "Data Source=" Then
                                ' Only Oracle strings use "Data Source=", so finding it flips the
                                ' provider box, which in turn disables the SQL Server-only inputs.
                                chkOracle.Checked = True
                                txtServerName.Text = sParams(iIndex).Substring(12)
                            End If
                        End If
                        If sParams(iIndex).Length > 6 Then
                            If sParams(iIndex).Substring(0, 7) = "Server=" Then
                                txtServerName.Text = sParams(iIndex).Substring(7)
                            End If
                        End If
                        If sParams(iIndex).Length > 8 Then
                            ' Only the lowercase "database=" that GetConnString writes is
                            ' recognised; other casings are ignored.
                            If sParams(iIndex).Substring(0, 9) = "database=" Then
                                txtDBName.Text = sParams(iIndex).Substring(9)
                            End If
                        End If
                        If sParams(iIndex).Length > 7 Then
                            If sParams(iIndex).Substring(0, 8) = "User ID=" Then
                                txtUserID.Text = sParams(iIndex).Substring(8)
                            End If
                        End If
                        If sParams(iIndex).Length > 19 Then
                            If sParams(iIndex).Substring(0, 20) = "Integrated Security=" Then
                                ' CBool accepts values such as "True" or "False"; any other value
                                ' throws, the outer Catch shows the message, and the remaining
                                ' pairs are skipped.
                                chkIntegrated.Checked = CBool(sParams(iIndex).Substring(20))
                            End If
                        End If
                        If sParams(iIndex).Length > 16 Then
                            If sParams(iIndex).Substring(0, 17) = "FailOver Partner=" Then
                                chkFailOver.Checked = True
                                txtFailOverServerName.Text = (sParams(iIndex).Substring(17))
                            End If
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "DBConn")
        Finally
            oFuncs = Nothing
        End Try
    End Sub

    Private Function GetProductFileName(ByVal iProductCode As Int16) As String

        Dim sFileName As String = "dbconn.txt"

        Try

            ' Indexes 0 to 28 correspond to combo positions, and any other value keeps
            ' "dbconn.txt". For example, index 27 with txtDBName "abc" gives
            ' "dorberelabcconn.txt".
            Select Case iProductCode
                Case 0 : sFileName = "cbsdbconn.txt"

                Case 1 : sFileName = "cbsdbconnsign.txt"

                Case 2 : sFileName = "cbsdbconnreport.txt"

                Case 3 : sFileName = "cbsdbconnmobile.txt"

                Case 4 : sFileName = "forexdbconn.txt"

                Case 5 : sFileName = "famsdbconn.txt"

                Case 6 : sFileName = "treasurydbconn.txt"

                Case 7 : sFileName = "MISdbconn.txt"

                Case 8 : sFileName = "cbsbrclientdbconn.txt"

                Case 9 : sFileName = "attendancedbconn.txt"

                Case 10 : sFileName = "hrsuitedbconn.txt"

                Case 11 : sFileName = "adminsuitedbconn.txt"

                Case 12 : sFileName = "umsdbconn.txt"

                Case 13 : sFileName = "hmsdbconn.txt"

                Case 14 : sFileName = "camsdbconn.txt"

                Case 15 : sFileName = "sfsdbconn.txt"

                Case 16 : sFileName = "lpsdbconn.txt"

                Case 17 : sFileName = "jrsdbconn.txt"

                Case 18 : sFileName = "eprocdbconn.txt"

                Case 19 : sFileName = "apmcdbconn.txt"

                Case 20 : sFileName = "sharesdbconn.txt"

                Case 21 : sFileName = "lmsdbconn.txt"

                Case 22 : sFileName = "fasdbconn.txt"

                Case 23 : sFileName = "erpdbconn.txt"

                Case 24 : sFileName = "ifasdbconn.txt"

                Case 25 : sFileName = "mpcbdbconn.txt"

                Case 26 : sFileName = "vstlbsnlconn.txt"

                Case 27 : sFileName = "dorberel" + txtDBName.Text.ToString.Trim + "conn.txt"

                Case 28 : sFileName = "bsnlepinuploadconn.txt"

            End Select

        Catch ex As Exception
            ' Callers receive an empty name on failure rather than an exception.
            sFileName = ""
        End Try

        Return sFileName

    End Function

    Private Sub chkOracle_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOracle.CheckedChanged

        ' Oracle strings carry no database, integrated security or failover keys, so those inputs
        ' are disabled while this box is checked.
        If chkOracle.Checked Then
            chkIntegrated.Enabled = False
            chkFailOver.Enabled = False
            txtFailOverServerName.Enabled = False
            txtDBName.Enabled = False
        Else
            chkIntegrated.Enabled = True
            chkFailOver.Enabled = True
            txtFailOverServerName.Enabled = True
            txtDBName.Enabled = True
        End If

    End Sub
    Private Function GetConnString() As String
        Dim sConnString As String = ""
        ' For example, server "ora1", user "u" and password "p" give "Data Source=ora1;User
        ' ID=u;Password= p;Max Pool Size=200;Unicode=True".
        If chkOracle.Checked Then
            sConnString = "Data Source=" + txtServerName.Text.Trim + ";User ID=" + txtUserID.Text.Trim + ";Password= " + txtPassword.Text.Trim + ";Max Pool Size=200;Unicode=True"
        Else
            If chkIntegrated.Checked Then
                sConnString = "Server=" + txtServerName.Text.Trim + ";database=" + txtDBName.Text.Trim + ";Integrated Security=True;Pooling=True;Max Pool Size=200"
            Else
                sConnString = "Server=" + txtServerName.Text.Trim + ";database=" + txtDBName.Text.Trim + ";User ID=" + txtUserID.Text.Trim + ";Password= " + txtPassword.Text.Trim + ";Pooling=True;Max Pool Size=200"
            End If
            ' The application name and the optional failover partner are appended only on the SQL
            ' Server branch, after either authentication form.
            sConnString += ";Application Name=iCBSNET"
            ' The failover partner is added only when the box is checked and the server name is
            ' non-blank; the name itself is appended untrimmed.
            If chkFailOver.Checked AndAlso txtFailOverServerName.Text.Trim <> "" Then
                sConnString += ";FailOver Partner=" + txtFailOverServerName.Text
            End If
        End If
        GetConnString = sConnString
    End Function


End Class
