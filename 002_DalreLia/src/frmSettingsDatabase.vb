' Edits the SQL Server connection string held by Settings through a dialog. On load, the stored
' string is parsed with SqlConnectionStringBuilder into the server, credentials, database and
' authentication mode, and OK rebuilds the string from those controls and saves it. The server and
' database lists fill only when their dropdowns first open, and two flags record whether each list
' is current. Editing the server text clears the database list and its flag, so the list is
' fetched again on the next open. The test button checks the required fields, then tries a real
' connection.
Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class frmSettingsDatabase

    ''' <summary>
    ''' Set only after a network scan succeeds, so the scan runs again on later drop-downs until one
    ''' completes.
    ''' </summary>
    Private m_blnServersPopulated As Boolean = False
    ''' <summary>
    ''' True once databases have been read for the current server text. Server edits and failed
    ''' reads leave it false.
    ''' </summary>
    Private m_blnDatastoresValid As Boolean = False

    Private Sub frmSettingsDatabase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This will load the settings into the screen
        LoadSettings()
    End Sub

    Private Sub butOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butOk.Click
        ' This will save the settings and close the form
        SaveSettings()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Authentication index 0 means integrated security and index 1 means a SQL login, matching
    ''' SaveSettings and cmbAuthentication_SelectedIndexChanged.
    ''' </summary>
    Private Sub LoadSettings()
        ' This will load the settings from the settings file
        Dim objSqlConnectionStringBuilder As New SqlConnectionStringBuilder

        ' Default
        cmbAuthentication.SelectedIndex = 0

        ' An unparsable stored string throws here and is caught below, so the form opens with
        ' blank fields and index 0.
        Try
            ' Load the settings
            objSqlConnectionStringBuilder.ConnectionString = Settings.ConnectionString

            ' Setting the server raises cmbServer_TextChanged, which clears the database list, so
            ' the database name is assigned afterwards.
            cmbServer.Text = objSqlConnectionStringBuilder.DataSource
            txtUsername.Text = objSqlConnectionStringBuilder.UserID
            txtPassword.Text = objSqlConnectionStringBuilder.Password
            cmbDatastore.Text = objSqlConnectionStringBuilder.InitialCatalog
            ' Setting the index raises SelectedIndexChanged, which enables the credential boxes
            ' only for index 1 (SQL login).
            cmbAuthentication.SelectedIndex = IIf(objSqlConnectionStringBuilder.IntegratedSecurity = True, 0, 1)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SaveSettings()
        ' This will save teh sttings to the settings object
        Dim objSqlConnectionStringBuilder As New SqlConnectionStringBuilder

        ' Build the connection string
        objSqlConnectionStringBuilder.DataSource = cmbServer.Text
        objSqlConnectionStringBuilder.UserID = txtUsername.Text
        objSqlConnectionStringBuilder.Password = txtPassword.Text
        objSqlConnectionStringBuilder.InitialCatalog = cmbDatastore.Text
        ' Index 0 gives Integrated Security=True, and index 1 gives False with the typed User ID
        ' and Password.
        objSqlConnectionStringBuilder.IntegratedSecurity = cmbAuthentication.SelectedIndex = 0
        objSqlConnectionStringBuilder.ConnectTimeout = 15
        ' Save the settings
        Settings.ConnectionString = objSqlConnectionStringBuilder.ConnectionString
        ' The form only builds the string, and Settings does the persisting.
        Settings.SaveSettings()
    End Sub

    ''' <summary>
    ''' This also fires when an item is picked from the list and while LoadSettings fills the form.
    ''' </summary>
    Private Sub cmbServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer.TextChanged
        ' This will force the re-lookup of datastores if the user changes the server
        m_blnDatastoresValid = False
        cmbDatastore.Items.Clear()
    End Sub

    Private Sub cmbAuthentication_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAuthentication.SelectedIndexChanged
        txtUsername.Enabled = (cmbAuthentication.SelectedIndex = 1)
        txtPassword.Enabled = (cmbAuthentication.SelectedIndex = 1)
    End Sub

    Private Sub cmbServer_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServer.DropDown
        ' This wil list all the servers
        If m_blnServersPopulated = False Then
            ' The flag is set only after PopulateNetworkServers returns, so a failed scan is
            ' retried, and Finally restores the cursor either way.
            Try
                Cursor = Cursors.WaitCursor
                PopulateNetworkServers(cmbServer)
                m_blnServersPopulated = True
            Catch ex As Exception

            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub cmbDatastore_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDatastore.DropDown
        ' The query runs only when a server is named, credentials suit the mode (index 0 needs
        ' none, index 1 needs both fields) and the list is stale. For example, index 1 with an
        ' empty password skips the lookup.
        If cmbServer.Text.Length > 0 AndAlso (cmbAuthentication.SelectedIndex = 0 OrElse (txtUsername.Text.Length > 0 AndAlso txtPassword.Text.Length > 0)) AndAlso m_blnDatastoresValid = False Then
            Cursor = Cursors.WaitCursor

            Try
                ' This will list all the datastores
                Cursor = Cursors.WaitCursor

                PopulateDataStores(cmbServer.Text, (cmbAuthentication.SelectedIndex = 0), txtUsername.Text, txtPassword.Text, cmbDatastore)

                ' Reached only when PopulateDataStores returns without throwing.
                m_blnDatastoresValid = True

            Catch ex As Exception

            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub butTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles butTest.Click
        ' This will test the connection
        TestConnection(cmbServer, (cmbAuthentication.SelectedIndex = 0), txtUsername, txtPassword, cmbDatastore)
    End Sub

    ''' <summary>
    ''' Each enumerated row becomes "Server" or "Server\Instance". For example, ServerName DB1 with
    ''' InstanceName SQLEXPRESS is added as "DB1\SQLEXPRESS", and an empty instance gives "DB1". The
    ''' parameter hides the form's own cmbServer field.
    ''' </summary>
    Private Sub PopulateNetworkServers(ByVal cmbServer As System.Windows.Forms.ComboBox)
        ' This will populate the server combobox with the network servers

        ' Clear the objects
        cmbServer.Items.Clear()

        Dim objDataSourceRow As DataRow
        ' The network enumeration can take several seconds, and its exceptions reach
        ' cmbServer_DropDown.
        Dim objDataSourceTable As DataTable = System.Data.Sql.SqlDataSourceEnumerator.Instance.GetDataSources()

        Try
            For Each objDataSourceRow In objDataSourceTable.Rows
                If objDataSourceRow("InstanceName").ToString = "" Then
                    cmbServer.Items.Add(objDataSourceRow("ServerName"))
                Else
                    cmbServer.Items.Add(objDataSourceRow("ServerName").ToString & "\" & objDataSourceRow("InstanceName").ToString)
                End If
            Next
        Finally
            ' Cleanup the objects
            objDataSourceTable.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Connects with no InitialCatalog and appends every name from master..sysdatabases to the
    ''' list. It does not clear the list first; it relies on cmbServer_TextChanged and the flag to
    ''' avoid duplicates. Open or query failures propagate to the caller.
    ''' </summary>
    Private Sub PopulateDataStores(ByVal strServer As String, ByVal blnIntegratedSecurity As Boolean, ByVal strUsername As String, ByVal strPassword As String, ByVal cmbDatastore As System.Windows.Forms.ComboBox)
        ' This will populate the datastores
        Dim objSqlConnectionStringBuilder As New SqlConnectionStringBuilder
        Dim rsSql As SqlClient.SqlDataReader

        ' Build the connection string
        objSqlConnectionStringBuilder.DataSource = strServer
        objSqlConnectionStringBuilder.UserID = strUsername
        objSqlConnectionStringBuilder.Password = strPassword
        objSqlConnectionStringBuilder.IntegratedSecurity = blnIntegratedSecurity
        objSqlConnectionStringBuilder.ConnectTimeout = 15

        Using cn As New SqlConnection(objSqlConnectionStringBuilder.ConnectionString)
            cn.Open()

            ' Get all the databases
            Using cmdSql As New SqlClient.SqlCommand("SELECT name FROM master..sysdatabases", cn)
                ' One second bounds the query itself, separately from the 15-second connect
                ' timeout.
                cmdSql.CommandTimeout = 1
                rsSql = cmdSql.ExecuteReader()

                Do While rsSql.Read()
                    cmbDatastore.Items.Add(rsSql("name"))
                Loop

                rsSql.Close()
            End Using
        End Using
        ' The connection should close here
    End Sub

    ''' <summary>
    ''' Fields are checked in the order server, username, password, database. The first empty one
    ''' gets a message and focus, and credentials are required only without integrated security.
    ''' </summary>
    Private Sub TestConnection(ByVal cmbServer As System.Windows.Forms.ComboBox, ByVal blnIntegratedSecurity As Boolean, ByVal txtUsername As System.Windows.Forms.TextBox, ByVal txtPassword As System.Windows.Forms.TextBox, ByVal cmbDatastore As System.Windows.Forms.ComboBox)
        ' This will test the database connection

        If cmbServer.Text.Length = 0 Then
            MsgBox("Please select a server.", MsgBoxStyle.Critical, "Test Connection")
            cmbServer.Focus()
            Exit Sub
        End If

        If txtUsername.Text.Length = 0 And blnIntegratedSecurity = False Then
            MsgBox("Please enter a username.", MsgBoxStyle.Critical, "Test Connection")
            txtUsername.Focus()
            Exit Sub
        End If

        If txtPassword.Text.Length = 0 And blnIntegratedSecurity = False Then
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
            ' Built the same way as in SaveSettings, so a passing test reflects what OK would
            ' store.
            Dim objSqlConnectionStringBuilder As New SqlConnectionStringBuilder

            ' Build the connection string
            objSqlConnectionStringBuilder.DataSource = cmbServer.Text
            objSqlConnectionStringBuilder.UserID = txtUsername.Text
            objSqlConnectionStringBuilder.Password = txtPassword.Text
            objSqlConnectionStringBuilder.InitialCatalog = cmbDatastore.Text
            objSqlConnectionStringBuilder.IntegratedSecurity = blnIntegratedSecurity
            objSqlConnectionStringBuilder.ConnectTimeout = 15
            ' Test the connection
            Using cn As New SqlConnection(objSqlConnectionStringBuilder.ConnectionString)
                cn.Open()
            End Using

            MsgBox("Connection successful!", MsgBoxStyle.OkOnly, "Test Connection")

        Catch ex As Exception
            ' Login failures, unknown databases and unreachable servers all surface here as the
            ' exception text.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Test Connection")
        End Try
        ' Reached after both the success and failure paths, because the Catch does not rethrow.
        Cursor = Cursors.Default
    End Sub
End Class
