' Edits the application's settings: stock-file and stocktake folders, file-name patterns, two
' daily trigger times, upload batch size and compression, the SQL Server connection and a
' supervisor password. LoadSettings fills the controls when the form loads, and SaveSettings
' writes them back only when OK is pressed, to both Settings and Database.Database.Settings. The
' server and database drop-downs are filled on first opening, and two flags record whether those
' lists are current. The supervisor password is hashed and saved at once by its own button,
' whether the form later closes with OK or Cancel.
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class frmSettings

  ''' <summary>
  ''' Set only after the network enumeration succeeds and never reset, so the server list is built
  ''' at most once for each form instance.
  ''' </summary>
  Private m_blnServersPopulated As Boolean = False
  ''' <summary>
  ''' True while cmbDatastore's items belong to the current server text. cmbServer_TextChanged
  ''' clears it, and a successful PopulateDataStores sets it.
  ''' </summary>
  Private m_blnDatastoresValid As Boolean = False

  Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles Me.Load

    LoadSettings()

  End Sub

  Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click

    ' Settings are saved before closing, so only OK persists edits. Cancel discards them, apart
    ' from a supervisor password already set.
    SaveSettings()

    DialogResult = Windows.Forms.DialogResult.OK
    Close()

  End Sub

  Private Sub butCancel_Click(sender As Object, e As EventArgs) Handles butCancel.Click

    ' The button's DialogResult closes only a dialog; the tray's Configure shows this form modeless.
    Close()

  End Sub


  Private Sub LoadSettings()

    Dim objConnectionString As New SqlConnectionStringBuilder

    txtStockFilesImportPath.Text = Settings.StockFilesImportPath
    txtStockFilesCompletedPath.Text = Settings.StockFilesCompletedPath

    txtStockFilesProductPattern.Text = Settings.StockFilesProductPattern
    txtStockFilesBarcodePattern.Text = Settings.StockFilesBarcodePattern

    ' The scheduler holds times of day as TimeSpan values, and adding one to a fixed date gives a
    ' DateTime the picker can show. For example, 02:30:00 becomes 1 Jan 1970 02:30. SaveSettings
    ' reads TimeOfDay back, which drops the date.
    dtpStockImportTime.Value = DateSerial(1970, 1, 1) + TaskScheduler.StockFilesImportTriggerTime
    dtpDeviceSyncTime.Value = DateSerial(1970, 1, 1) + TaskScheduler.DeviceSyncTriggerTime

    nudUploadBatchSize.Value = Database.Database.Settings.UploadBatchSize
    cbUploadUseCompression.Checked = Database.Database.Settings.UploadUseCompression

    txtImportPath.Text = Settings.ImportPath
    txtImportProcessedPath.Text = Settings.ImportProcessedPath
    txtExportPath.Text = Settings.ExportPath

    ' Integrated security is selected before parsing, so an empty or unparsable stored string
    ' leaves it in place. Any exception from the builder stops the remaining assignments, and
    ' those controls keep their current values.
    cmbAuthentication.SelectedIndex = 0
    Try
      objConnectionString.ConnectionString = Settings.ConnectionString
      ' Setting the server text fires cmbServer_TextChanged, which clears the datastore list
      ' before the stored catalog name is shown.
      cmbServer.Text = objConnectionString.DataSource
      txtUsername.Text = objConnectionString.UserID
      txtPassword.Text = objConnectionString.Password
      cmbDatastore.Text = objConnectionString.InitialCatalog
      ' Index 0 means integrated security and index 1 means SQL login. SaveSettings, the datastore
      ' drop-down and butTest use the same mapping. Changing the index also enables or disables
      ' the login boxes through cmbAuthentication_SelectedIndexChanged.
      cmbAuthentication.SelectedIndex = IIf(objConnectionString.IntegratedSecurity, 0, 1)
    Catch ex As Exception
    End Try

  End Sub


  Private Sub SaveSettings()

    Dim objConnectionString As New SqlConnectionStringBuilder

    Settings.StockFilesImportPath = txtStockFilesImportPath.Text
    Settings.StockFilesCompletedPath = txtStockFilesCompletedPath.Text

    Settings.StockFilesProductPattern = txtStockFilesProductPattern.Text
    Settings.StockFilesBarcodePattern = txtStockFilesBarcodePattern.Text

    ' Only the time of day is kept from each picker.
    TaskScheduler.StockFilesImportTriggerTime = dtpStockImportTime.Value.TimeOfDay
    TaskScheduler.DeviceSyncTriggerTime = dtpDeviceSyncTime.Value.TimeOfDay

    Settings.ImportPath = txtImportPath.Text
    Settings.ImportProcessedPath = txtImportProcessedPath.Text
    Settings.ExportPath = txtExportPath.Text

    objConnectionString.DataSource = cmbServer.Text
    objConnectionString.UserID = txtUsername.Text
    objConnectionString.Password = txtPassword.Text
    objConnectionString.InitialCatalog = cmbDatastore.Text
    objConnectionString.IntegratedSecurity = (cmbAuthentication.SelectedIndex = 0)
    ' This is the same 15-second connect timeout that PopulateDataStores and TestConnection use.
    objConnectionString.ConnectTimeout = 15
    Settings.ConnectionString = objConnectionString.ConnectionString
    ' Batch size and compression are stored twice: here as SyncBatchSize and SyncUseCompression,
    ' and below in Database.Database.Settings. Each store is saved separately.
    Settings.SyncBatchSize = nudUploadBatchSize.Value
    Settings.SyncUseCompression = cbUploadUseCompression.Checked

    Settings.SaveSettings()

    Database.Database.Settings.UploadBatchSize = nudUploadBatchSize.Value
    Database.Database.Settings.UploadUseCompression = cbUploadUseCompression.Checked
    Database.Database.Settings.Save()

  End Sub


  Private Sub butStockFilesImportPathBrowse_Click(sender As Object, e As EventArgs) Handles butStockFilesImportPathBrowse.Click

    Using dlgFolder As New FolderBrowserDialog

      dlgFolder.Description = "Select the stock files import path"
      dlgFolder.ShowNewFolderButton = True
      If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then

        txtStockFilesImportPath.Text = dlgFolder.SelectedPath

      End If
    End Using
  End Sub


  Private Sub butStockFilesCompletedPathBrowse_Click(sender As Object, e As EventArgs) Handles butStockFilesCompletedPathBrowse.Click

    Using dlgFolder As New FolderBrowserDialog

      dlgFolder.Description = "Select the stock files completed path"
      dlgFolder.ShowNewFolderButton = True
      If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then

        txtStockFilesCompletedPath.Text = dlgFolder.SelectedPath

      End If
    End Using
  End Sub

  Private Sub butImportPathBrowse_Click(sender As Object, e As EventArgs) Handles butImportPathBrowse.Click

    Using dlgFolder As New FolderBrowserDialog

      dlgFolder.Description = "Select a folder to import stocktakes from."
      ' The picker opens at the current path, and the text box changes only when the user confirms
      ' with OK.
      dlgFolder.SelectedPath = txtImportPath.Text
      If dlgFolder.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        txtImportPath.Text = dlgFolder.SelectedPath
      End If

    End Using

  End Sub

  Private Sub butImportProcessedPathBrowse_Click(sender As Object, e As EventArgs) Handles butImportProcessedPathBrowse.Click

    Using dlgFolder As New FolderBrowserDialog

      dlgFolder.Description = "Select a folder to move imported stocktakes to."
      dlgFolder.SelectedPath = txtImportProcessedPath.Text
      If dlgFolder.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        txtImportProcessedPath.Text = dlgFolder.SelectedPath
      End If

    End Using

  End Sub

  Private Sub butExportPathBrowse_Click(sender As Object, e As EventArgs) Handles butExportPathBrowse.Click

    Using dlgFolder As New FolderBrowserDialog

      dlgFolder.Description = "Select a folder to export stocktake results to."
      dlgFolder.SelectedPath = txtExportPath.Text
      If dlgFolder.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        txtExportPath.Text = dlgFolder.SelectedPath
      End If

    End Using

  End Sub


  Private Sub cmbServer_TextChanged(sender As Object, e As EventArgs) Handles cmbServer.TextChanged

    ' Any edit to the server name makes the database list stale, so the next drop-down queries the
    ' new server.
    m_blnDatastoresValid = False
    cmbDatastore.Items.Clear()

  End Sub

  Private Sub cmbAuthentication_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbAuthentication.SelectedIndexChanged

    ' The login boxes are editable only for SQL authentication (index 1).
    txtUsername.Enabled = (cmbAuthentication.SelectedIndex = 1)
    txtPassword.Enabled = (cmbAuthentication.SelectedIndex = 1)

  End Sub


  Private Sub cmbServer_DropDown(sender As Object, e As EventArgs) Handles cmbServer.DropDown

    ' If enumeration throws, the flag stays False and the next drop-down tries again. Finally
    ' restores the cursor in both cases.
    If m_blnServersPopulated = False Then

      Try

        Cursor = Cursors.WaitCursor

        'We only want to populate this once.  When opening the form multiple times in the single session,
        ' it doesn't seem to update
        PopulateNetworkServers(cmbServer)
        m_blnServersPopulated = True

      Catch ex As Exception

      Finally

        Cursor = Cursors.Default

      End Try

    End If

  End Sub


  Private Sub cmbDatastore_DropDown(sender As Object, e As EventArgs) Handles cmbDatastore.DropDown

    ' Queries only when a server is given, the credentials are complete for the chosen mode and
    ' the list is stale. For example, SQL authentication with a username but an empty password
    ' does nothing. A failed query leaves the flag False, so the next drop-down retries.
    If (cmbServer.Text.Length > 0) AndAlso ((cmbAuthentication.SelectedIndex = 0) OrElse ((txtUsername.Text.Length > 0) AndAlso (txtPassword.Text.Length > 0))) AndAlso (m_blnDatastoresValid = False) Then

      Cursor = Cursors.WaitCursor
      Try

        Cursor = Cursors.WaitCursor
        PopulateDataStores(cmbServer.Text, (cmbAuthentication.SelectedIndex = 0), txtUsername.Text, txtPassword.Text, cmbDatastore)
        m_blnDatastoresValid = True

      Catch ex As Exception

      Finally

        Cursor = Cursors.Default

      End Try

    End If

  End Sub

  Private Sub butTest_Click(sender As Object, e As EventArgs) Handles butTest.Click

    TestConnection(cmbServer, (cmbAuthentication.SelectedIndex = 0), txtUsername, txtPassword, cmbDatastore)

  End Sub

  Private Sub butSupervisorPasswordSet_Click(sender As Object, e As EventArgs) Handles butSupervisorPasswordSet.Click

    ' An empty box clears the stored hash, and any other text stores its hash from
    ' Crypto.GeneratePasswordHash. Both branches save immediately rather than waiting for OK.
    If String.IsNullOrEmpty(txtSupervisorPassword.Text) Then
      Settings.SupervisorPasswordHash = String.Empty
      Settings.SaveSettings()
    Else
      Settings.SupervisorPasswordHash = Crypto.GeneratePasswordHash(txtSupervisorPassword.Text)
      Settings.SaveSettings()
    End If
  End Sub


  ''' <summary>
  ''' GetDataSources returns a table of SQL Server instances visible on the network. A default
  ''' instance (empty InstanceName) is listed as the server name alone; a named one becomes
  ''' "SERVER\INSTANCE".
  ''' </summary>
  Private Sub PopulateNetworkServers(cmbServer As ComboBox)

    cmbServer.Items.Clear()

    Dim objRow As DataRow
    Using objServers As DataTable = SqlDataSourceEnumerator.Instance.GetDataSources()

      For Each objRow In objServers.Rows
        If objRow("InstanceName").ToString = "" Then
          cmbServer.Items.Add(objRow("ServerName"))
        Else
          cmbServer.Items.Add(objRow("ServerName").ToString & "\" & objRow("InstanceName").ToString)
        End If
      Next

    End Using

  End Sub


  ''' <summary>
  ''' Connects without an initial catalog and appends every database name from master..sysdatabases
  ''' to the combo box. It does not clear the list itself; the caller relies on
  ''' cmbServer_TextChanged having done so. Exceptions propagate to cmbDatastore_DropDown, which
  ''' keeps the list marked stale.
  ''' </summary>
  Private Sub PopulateDataStores(strServer As String, blnIntegratedSecurity As Boolean, strUsername As String, strPassword As String, cmbDatastore As ComboBox)

    Dim objConnectionString As New SqlConnectionStringBuilder

    objConnectionString.DataSource = strServer
    objConnectionString.UserID = strUsername
    objConnectionString.Password = strPassword
    objConnectionString.IntegratedSecurity = blnIntegratedSecurity
    objConnectionString.ConnectTimeout = 15

    Using objConnection As New SqlConnection(objConnectionString.ConnectionString)

      objConnection.Open()

      Using objCommand As New SqlCommand("SELECT name FROM master..sysdatabases", objConnection)

        ' The query gets a 1-second command timeout, separate from the 15-second connect timeout.
        objCommand.CommandTimeout = 1
        Dim objReader As SqlDataReader = objCommand.ExecuteReader()
        While objReader.Read()
          cmbDatastore.Items.Add(objReader("name"))
        End While
        ' The reader is closed before the Using blocks dispose the command and connection.
        objReader.Close()

      End Using

    End Using

  End Sub


  ''' <summary>
  ''' Checks fields in order: server, username, password, data store. The first empty one shows a
  ''' message and takes focus. Username and password are required only when integrated security is
  ''' off. The connection string is built as SaveSettings builds it.
  ''' </summary>
  Private Sub TestConnection(cmbServer As ComboBox, blnIntegratedSecurity As Boolean, txtUsername As TextBox, txtPassword As TextBox, cmbDatastore As ComboBox)

    If cmbServer.Text.Length = 0 Then
      MsgBox("Please select a server.", MsgBoxStyle.Critical, "Test Connection")
      cmbServer.Focus()
      Exit Sub
    End If

    If txtUsername.Text.Length = 0 And Not blnIntegratedSecurity Then
      MsgBox("Please enter a username.", MsgBoxStyle.Critical, "Test Connection")
      txtUsername.Focus()
      Exit Sub
    End If

    If txtPassword.Text.Length = 0 And Not blnIntegratedSecurity Then
      MsgBox("Please enter a password.", MsgBoxStyle.Critical, "Test Connection")
      txtPassword.Focus()
      Exit Sub
    End If

    If cmbDatastore.Text.Length = 0 Then
      MsgBox("Please select a data store.", MsgBoxStyle.Critical, "Test Connection")
      cmbDatastore.Focus()
      Exit Sub
    End If

    Cursor = Cursors.WaitCursor
    Try

      Dim objConnectionString As New SqlConnectionStringBuilder

      objConnectionString.DataSource = cmbServer.Text
      objConnectionString.UserID = txtUsername.Text
      objConnectionString.Password = txtPassword.Text
      objConnectionString.InitialCatalog = cmbDatastore.Text
      objConnectionString.IntegratedSecurity = blnIntegratedSecurity
      objConnectionString.ConnectTimeout = 15

      ' Opening and immediately disposing the connection shows whether the server, credentials and
      ' catalog are accepted. Any failure is reported by its exception message.
      Using objConnection As New SqlConnection(objConnectionString.ConnectionString)
        objConnection.Open()
      End Using

      MsgBox("Connection successful!", MsgBoxStyle.OkOnly, "Test Connection")

    Catch ex As Exception

      MsgBox(ex.Message, MsgBoxStyle.Critical, "Test Connection")

    End Try
    ' The cursor is restored after both success and failure, because the Catch block handles every
    ' exception.
    Cursor = Cursors.Default

  End Sub

End Class
