''' <summary>
''' Checks the admin password dialog inside one Ui.Run call, using settings built just for the test.
''' The first dialog gets a salted hash of "Right1". Its Shown handler first types "right1" and
''' expects the form to stay open with no result and its message visible, so the check is
''' case-sensitive, then types "Right1". The second dialog runs with settings that hold no hash and
''' is expected to return OK without Shown ever firing. Settings are saved first and restored in
''' Finally, and results are kept in flags and asserted only after the UI code ends.
''' </summary>
<Collection("WinForms")>
Public Class AdminDialogTests

    <Fact>
    Public Sub AdminDialogRefusesWrongPasswordAcceptsRightOneAndNeedsNoneWithoutHash()
        Dim csSaved = modMain.Settings
        Dim blnOpenAfterWrong, blnMessage, blnShownWithoutHash As Boolean
        Dim drRight, drNoHash As DialogResult
        Try
            modMain.Settings = New clsSettings With {.AdminPasswordSalt = Crypto.GenerateSalt()}
            modMain.Settings.AdminPasswordHash = Crypto.HashPassword("Right1", modMain.Settings.AdminPasswordSalt)
            Ui.Run(Sub()
                       Using frmAdmin As New frmAuthenticateAdmin
                           AddHandler frmAdmin.Shown, Sub()
                                                          frmAdmin.txtPassword.Text = "right1"
                                                          frmAdmin.butOk.PerformClick()
                                                          blnOpenAfterWrong = frmAdmin.Visible AndAlso frmAdmin.DialogResult = DialogResult.None
                                                          blnMessage = frmAdmin.lblMessage.Visible
                                                          frmAdmin.txtPassword.Text = "Right1"
                                                          frmAdmin.butOk.PerformClick()
                                                          ' If the right password did not set OK, closing the
                                                          ' form stops ShowDialog from waiting forever and
                                                          ' lets the assertion fail instead.
                                                          If frmAdmin.DialogResult <> DialogResult.OK Then frmAdmin.Close()
                                                      End Sub
                           drRight = frmAdmin.ShowDialog(Nothing)
                       End Using
                       modMain.Settings = New clsSettings
                       Using frmAdmin As New frmAuthenticateAdmin
                           AddHandler frmAdmin.Shown, Sub()
                                                          blnShownWithoutHash = True
                                                          frmAdmin.Close()
                                                      End Sub
                           drNoHash = frmAdmin.ShowDialog(Nothing)
                       End Using
                   End Sub)
        Finally
            modMain.Settings = csSaved
        End Try
        Assert.True(blnOpenAfterWrong)
        Assert.True(blnMessage)
        Assert.Equal(DialogResult.OK, drRight)
        Assert.Equal(DialogResult.OK, drNoHash)
        Assert.False(blnShownWithoutHash)
    End Sub

End Class
