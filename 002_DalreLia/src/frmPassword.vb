''' <summary>
''' Gates an action behind the supervisor password: Authenticate returns True at once when no
''' password hash is configured, and otherwise shows this form modally and returns True only when it
''' closes with OK, which happens only after Crypto.VerifyPassword accepts the typed text.
''' </summary>
Public Class frmPassword

    Public Shared Function Authenticate( _
                                        Optional ByVal frmParent As Form = Nothing) As Boolean

        If String.IsNullOrEmpty(Settings.SupervisorPasswordHash) Then
            Authenticate = True
            Exit Function
        End If

        Using frmPW As New frmPassword
            If (frmParent Is Nothing) Then
                Authenticate = (frmPW.ShowDialog = Windows.Forms.DialogResult.OK)
            Else
                Authenticate = (frmPW.ShowDialog(frmParent) = Windows.Forms.DialogResult.OK)
            End If
        End Using

    End Function

    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click

        If Crypto.VerifyPassword(txtPassword.Text) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ' Each rejected entry blocks for two seconds before the message appears, which slows
            ' repeated guesses.
            System.Threading.Thread.Sleep(2000)
            lblMessage.Text = "Incorrect password"
            lblMessage.Visible = True
        End If

    End Sub

    Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged

        ' Typing again hides the stale error.
        lblMessage.Visible = False

    End Sub
End Class
