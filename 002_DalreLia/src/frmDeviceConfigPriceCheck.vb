''' <summary>
''' Edits a price-check kiosk's settings, one string kept on the device, as text.
''' </summary>
Public Class frmDeviceConfigPriceCheck

    Private m_scClient As SyncClient

    ''' <summary>
    ''' Setting the client downloads the device's settings, so a failure reaches the caller.
    ''' </summary>
    Public WriteOnly Property SyncClient As SyncClient
        Set(value As SyncClient)
            m_scClient = value
            txtSettings.Text = m_scClient.DownloadConfiguration()
        End Set
    End Property

    ''' <summary>
    ''' OK sends the text to the device; Cancel sends nothing.
    ''' </summary>
    Public Shadows Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
        ShowDialog = MyBase.ShowDialog(owner)
        If ShowDialog = DialogResult.OK Then m_scClient.UploadConfiguration(txtSettings.Text)
    End Function
End Class
