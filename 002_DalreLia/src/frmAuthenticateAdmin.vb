''' <summary>
''' Asks for the admin password (unlocking a stocktake, ignoring a sync mismatch). Like frmPassword,
''' but checked against the salted PBKDF2 hash in Settings.AdminPasswordHash/AdminPasswordSalt.
''' </summary>
Public Class frmAuthenticateAdmin

    ''' <summary>
    ''' With no admin password hash stored there is nothing to check, as in frmPassword.Authenticate:
    ''' OK is returned and no dialog is shown.
    ''' </summary>
    Public Shadows Function ShowDialog(owner As IWin32Window) As DialogResult

        If Settings.AdminPasswordHash Is Nothing OrElse Settings.AdminPasswordHash.Length = 0 Then Return DialogResult.OK

        Return MyBase.ShowDialog(owner)

    End Function

    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click

        ' A missing or short salt gives no hash, so nothing matches.
        Dim abytHash As Byte() = Crypto.HashPassword(txtPassword.Text, If(Settings.AdminPasswordSalt, New Byte() {}))

        If abytHash IsNot Nothing AndAlso Crypto.CompareHashes(abytHash, Settings.AdminPasswordHash) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' As in frmPassword: pause, show the message and leave the dialog open for another try.
            System.Threading.Thread.Sleep(2000)
            lblMessage.Text = "Incorrect password"
            lblMessage.Visible = True
        End If

    End Sub

    Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged

        lblMessage.Visible = False

    End Sub
End Class
